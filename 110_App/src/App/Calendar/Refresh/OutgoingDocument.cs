/*
 * Outgoing-document subform with a number, creation dates, a logo and a header, plus a nested
 * DocumentHeader merged in that builds the standard header from the report's addressees.
 * ApplyValue loads the report's template row and decodes its logo into a bitmap. If the template
 * names a header, it renders that header layout. Only then does it run the base step, which
 * applies flag defaults to the fields. GetFieldIds joins the form's own five numbers with the
 * header's two.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Drawing;
using System.Linq;
using Microsoft.VisualBasic;
using System.IO;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    // Общий документ
    [Documents.Caption("Документ", "Документ")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class OutgoingDocument : Addresses.BaseForm
    {
        [App.Reporting2.FormField(548L, "Номер", "____")]
        [Documents.Caption("Исходящий номер")]
        public App.Adapters.XmlFieldElement Number;

        [App.Reporting2.FormField(161L, "Дата", "«__» _____ 20__ г.")]
        [Documents.Caption("Дата создания")]
        public App.Adapters.XmlFieldElement CreationDate;

        [App.Reporting2.FormField(640L, "Дата_сокр.", "«__» _____ 20__ г.")]
        [Documents.Caption("Дата создания (сокр.)")]
        public App.Adapters.XmlFieldElement ShortCreationDate;

        [App.Reporting2.FormField(0L, "Логотип", "")]
        [Documents.Caption("Логотип")]
        public App.Adapters.XmlFieldElement Logo;

        [App.Reporting2.FormField(551L, "Шапка", "")]
        [Documents.Caption("Заголовок документа")]
        public App.Adapters.XmlFieldElement Header;

        protected override void ApplyValue(object value)
        {
            // The value is cast to ReportBase with no type test, so it must be one. The template
            // set must hold at least one row, because Templates[0] is read directly.
            global::CreditorRegistry.TemplateDataSet templates = global::DataAccess.ReportBuilder.LoadDataSetById(((global::Reports.ReportBase)value).RecordId);
            // A null or zero-length logo leaves the Logo field as it was.
            bool hasLogo = !templates.Templates[0].IsLogoNull() && templates.Templates[0].Logo.Length > 0;
            if (hasLogo)
            {
                // The stream is not disposed: an Image created by FromStream needs its stream open
                // for as long as the image is used.
                Bitmap logo = (Bitmap)Image.FromStream(new MemoryStream(templates.Templates[0].Logo));
                this.Logo.SetData(logo);
            }
            global::Reports.ReportBase report = (global::Reports.ReportBase)value;
            Guid headerId = templates.Templates[0].HeaderId;
            // A layout is built only when the template carries a header id. A null layout is
            // stored as an empty string.
            bool hasHeader = headerId != Guid.Empty;
            if (hasHeader)
            {
                object header = global::DataAccess.ReportBuilder.BuildLayout(headerId, report.BuildReportModel(headerId), report.FirstLoan());
                this.Header.SetData(RuntimeHelpers.GetObjectValue(header ?? string.Empty));
            }
            // Runs last, so the flag-row defaults are applied after the logo and header data are
            // set.
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
        }

        [SpecialName]
        public override long[] GetFieldIds()
        {
            // A fresh array on each call: 548, 161, 163, 409 and 551, followed by 785 and 741.
            ArrayList arrayList = new ArrayList();
            arrayList.AddRange(OutgoingDocument.FieldIds);
            arrayList.AddRange(OutgoingDocument.DocumentHeader.FieldIds);
            return (long[])arrayList.ToArray(typeof(long));
        }

        /// <summary>
        /// Starts On, while the DocumentHeader it merges starts Off.
        /// </summary>
        public OutgoingDocument()
            : base(App.Resources.StringTable.DocumentName(), App.Appointments.ToggleState.On, App.Resources.StringTable.OutgoingDocumentTitle())
        {
            this.header = null;
            Merge(new DocumentHeader());
        }

        protected static long[] FieldIds = new long[]
        {
            548L, 161L, 163L, 409L, 551L
        };

        protected OutgoingDocument.DocumentHeader header;

        /// <summary>
        /// Header subform. Its Standard field receives the header that HeaderBuilder builds from
        /// the report's store, record id, procedure, primary Guid and addressees.
        /// </summary>
        [Documents.Caption("Шапка документа", "Шапка_документа")]
        public class DocumentHeader : Addresses.BaseForm
        {
            [App.Reporting2.FormField(785L, "Стандартная", "")]
            [Documents.Caption("Стандартная")]
            public App.Adapters.XmlFieldElement Standard;

            [App.Reporting2.FormField(741L, "Получатели", "________________")]
            [Documents.Caption("С получателями")]
            protected App.Adapters.XmlFieldElement RecipientsHeader;

            public DocumentHeader()
                : base(App.Resources.StringTable.HeaderName(), App.Appointments.ToggleState.Off, App.Resources.StringTable.HeaderTitle())
            {
            }

            protected override void ApplyValue(object value)
            {
                // The value must be a SubscriptionReport because of this unchecked cast. The
                // standard header is set before the base step applies the flag defaults.
                App.Reporting2.SubscriptionReport report = (App.Reporting2.SubscriptionReport)value;
                global::Reports.HeaderBuilder builder = new global::Reports.HeaderBuilder(report.Store, report.RecordId, report.Procedure, report.GetPrimaryGuid(), report.Addressees);
                this.Standard.SetData(builder.Build());
                base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
            }

            protected internal static long[] FieldIds = new long[]
            {
                785L, 741L
            };
        }
    }
}
