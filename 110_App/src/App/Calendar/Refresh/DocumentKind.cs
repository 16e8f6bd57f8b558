/*
 * Document subform with the document type in four grammatical cases, plus the document number and
 * date. Its six fields carry id 0 in their attributes and get owners 725, 731, 704, 709, 705 and
 * 706 from the constructor. It keeps the inherited GetFieldIds, and Debtor2 merges an instance of
 * it.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [Documents.Caption("Документ", "Документ")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class DocumentKind : Addresses.BaseForm
    {
        [App.Reporting2.FormField(0L, "Тип_документа", "________________________")]
        [Documents.Caption("Тип документа")]
        protected App.Adapters.XmlFieldElement DocumentType;

        [App.Reporting2.FormField(0L, "Тип_документа_род", "________________________")]
        [Documents.Caption("Тип документа (р. п.)")]
        protected App.Adapters.XmlFieldElement TypeGenitive;

        [App.Reporting2.FormField(0L, "Тип_документа_твор", "________________________")]
        [Documents.Caption("Тип документа (тв. п.)")]
        protected App.Adapters.XmlFieldElement TypeInstrumental;

        [App.Reporting2.FormField(0L, "Тип_документа_дат", "________________________")]
        [Documents.Caption("Тип документа (дат. п.)")]
        protected App.Adapters.XmlFieldElement TypeDative;

        [App.Reporting2.FormField(0L, "Номер_документа", "____________")]
        [Documents.Caption("Номер документа")]
        protected App.Adapters.XmlFieldElement DocumentNumber;

        [App.Reporting2.FormField(0L, "Дата_документа", "__.__.____ г.")]
        [Documents.Caption("Дата документа")]
        protected App.Adapters.XmlFieldElement DocumentDate;

        /// <summary>
        /// Starts Off. The field objects must already exist after the base constructor for these
        /// SetOwner calls to succeed.
        /// </summary>
        public DocumentKind()
            : base(App.Resources.StringTable.DocumentName(), App.Appointments.ToggleState.Off, App.Resources.StringTable.DocumentName())
        {
            this.DocumentType.SetOwner(725);
            this.TypeGenitive.SetOwner(731);
            this.TypeInstrumental.SetOwner(704);
            this.TypeDative.SetOwner(709);
            this.DocumentNumber.SetOwner(705);
            this.DocumentDate.SetOwner(706);
        }

        /// <summary>
        /// The same six numbers, in SetOwner order.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            725L, 731L, 704L, 709L, 705L, 706L
        };
    }
}
