/*
 * Fills a mail form from a SubscriptionReport. ApplyValue takes the report's mail row, builds a
 * per-character grid and an attachment table through ReportTableBuilder, and writes them into the
 * form fields with recipient, address, item count and cost. It then hands the report to BaseForm.
 * The constructor merges a RequestDocument into the form, and GetFieldIds joins this class's
 * eleven ids with RequestDocument.FieldIds so that both sets are reported together.
 */
using Addresses;
using App.Adapters;
using App.Appointments;
using App.Reporting2;
using App.Resources;
using Documents;
using System.Collections;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [DataSign("Исходящее", "Исходящее")]
    [ComVisible(true)]
    public class OutgoingMailDocument : BaseForm
    {
        /// <summary>
        /// Номер_отправления_табл
        /// </summary>
        [FormField(675L, "Номер_отправления_табл", "________________________"), DataSign("Номер почтового отправления (таблица)")]
        public XmlFieldElement PostalNumberTable;

        /// <summary>
        /// Получатель_письма
        /// </summary>
        [FormField(676L, "Получатель_письма", "____"), DataSign("Получатель письма")]
        public XmlFieldElement LetterRecipient;

        /// <summary>
        /// Адрес_получателя
        /// </summary>
        [FormField(677L, "Адрес_получателя", "____"), DataSign("Адрес получателя")]
        public XmlFieldElement RecipientAddress;

        /// <summary>
        /// Таблица_описи_вложений
        /// </summary>
        [FormField(678L, "Таблица_описи_вложений", "____"), DataSign("Таблица описи вложений")]
        public XmlFieldElement AttachmentInventory;

        /// <summary>
        /// Количество_предметов
        /// </summary>
        [FormField(679L, "Количество_предметов", "____"), DataSign("Количество предметов (шт.)")]
        public XmlFieldElement ItemCount;

        /// <summary>
        /// Объявленная_ценность
        /// </summary>
        [FormField(680L, "Объявленная_ценность", "____"), DataSign("Стоимость объявленной ценности (руб.)")]
        public XmlFieldElement DeclaredValue;

        /// <summary>
        /// Дата_направления_запроса_должнику
        /// </summary>
        [FormField(691L, "Дата_направления_запроса_должнику", "________"), DataSign("Дата направления запроса должнику")]
        public XmlFieldElement DebtorRequestDate;

        /// <summary>
        /// Дата_направления_запроса_руководителю
        /// </summary>
        [FormField(692L, "Дата_направления_запроса_руководителю", "________"), DataSign("Дата направления запроса руководителю должника")]
        public XmlFieldElement ManagerRequestDate;

        /// <summary>
        /// Дата_отправки_ССП
        /// </summary>
        [FormField(747L, "Дата_отправки_ССП", "________"), DataSign("Дата отправки (ССП)")]
        public XmlFieldElement DispatchDate;

        /// <summary>
        /// Адрес_доставки_ССП
        /// </summary>
        [FormField(748L, "Адрес_доставки_ССП", "________"), DataSign("Адрес доставки (ССП)")]
        public XmlFieldElement DispatchAddress;

        /// <summary>
        /// Получатель_ССП
        /// </summary>
        [FormField(749L, "Получатель_ССП", "________"), DataSign("Получатель (ССП)")]
        public XmlFieldElement DispatchRecipient;

        protected RequestDocument ParentRequest;
        /// <summary>
        /// The eleven ids repeat the FormField ids declared above in the same order, so a new field
        /// needs its id added here too.
        /// </summary>
        protected static long[] FieldIds = new long[]
        {
        675L,
        676L,
        677L,
        678L,
        679L,
        680L,
        691L,
        692L,
        747L,
        748L,
        749L
        };

        protected override void ApplyValue(object aa)
        {
            // The direct cast throws InvalidCastException when the value is not a
            // SubscriptionReport, while a null MailRow is allowed and only skips the field writes.
            global::CreditorRegistry.MailOutDataSet.MailOutRow ab = ((SubscriptionReport)aa).MailRow;
            // The builder is created before the null check and stores the row in a static field
            // shared by every ReportTableBuilder, so no other builder may be constructed between
            // here and the calls below.
            global::Reporting2.ReportTableBuilder ac = new global::Reporting2.ReportTableBuilder(ab);
            if (ab != null)
            {
                PostalNumberTable.SetData(ac.BuildCharacterGrid());
                this.LetterRecipient.SetData(ab.Body);
                this.RecipientAddress.SetData(ab.Recipient);
                this.AttachmentInventory.SetData(ac.BuildSummaryTable());
                // RecordCount is set by BuildSummaryTable, so this line must follow it; with three
                // attachment files the count is 4.
                this.ItemCount.SetData(ac.RecordCount.ToString() + StringTable.MailItemsSuffix());
                this.DeclaredValue.SetData(ab.Cost.ToString() + StringTable.CostSuffix());
            }

            // Runs for null mail rows too, so the base handling is never skipped.
            base.ApplyValue(aa);
        }

        public override long[] GetFieldIds()
        {
            var aa = new ArrayList();
            aa.AddRange(FieldIds);
            // RequestDocument.FieldIds is an empty array, so the result holds only the eleven ids
            // above.
            aa.AddRange(RequestDocument.FieldIds);
            return (long[])aa.ToArray(typeof(long));
        }

        public OutgoingMailDocument() : base(StringTable.OutgoingTitle(), ToggleState.Off, StringTable.OutgoingTitle())
        {
            ParentRequest = null;
            // Each form merges its own new RequestDocument, matching the RequestDocument ids that
            // GetFieldIds appends.
            this.Merge(new RequestDocument());
        }
    }
}
