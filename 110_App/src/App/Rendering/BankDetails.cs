/*
 * A bank requisites form on BaseForm whose eight fields carry their numbers, 863 to 870, directly
 * in the form-field attribute instead of receiving them in a constructor. It declares no
 * ApplyValue of its own. Manager2 attaches one instance in its constructor.
 */
#pragma warning disable
namespace App.Rendering
{
    [global::Documents.Caption("Банковские реквизиты", "Банк_реквизиты")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class BankDetails : global::Addresses.BaseForm
    {
        
        /// <summary>
        /// The field names mirror BankAccountBase and ClosableAccountBase, but this class does not
        /// derive from either, so the fields are declared again here with their own numbers.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(863, "Номер_счета", "________________"), global::Documents.Caption("Номер счета АУ")]
        protected global::App.Adapters.XmlFieldElement AccountNumber;
        
        [global::App.Reporting2.FormFieldAttribute(864, "Банк", "________________"), global::Documents.Caption("Наименование банка")]
        protected global::App.Adapters.XmlFieldElement BankName;
        
        [global::App.Reporting2.FormFieldAttribute(865, "КС_банка", "________________"), global::Documents.Caption("КС банка")]
        protected global::App.Adapters.XmlFieldElement CorrespondentAccount;
        
        [global::App.Reporting2.FormFieldAttribute(866, "БИК_банка", "________________"), global::Documents.Caption("БИК банка")]
        protected global::App.Adapters.XmlFieldElement Bik;
        
        [global::App.Reporting2.FormFieldAttribute(867, "ИНН_банка", "________________"), global::Documents.Caption("ИНН банка")]
        protected global::App.Adapters.XmlFieldElement BankInn;
        
        [global::App.Reporting2.FormFieldAttribute(868, "КПП_банка", "________________"), global::Documents.Caption("КПП банка")]
        protected global::App.Adapters.XmlFieldElement BankKpp;
        
        [global::App.Reporting2.FormFieldAttribute(869, "ОГРН_банка", "________________"), global::Documents.Caption("ОГРН банка")]
        protected global::App.Adapters.XmlFieldElement BankOgrn;
        
        /// <summary>
        /// Has an empty caption with true as the second argument, in the same form as
        /// ClosableAccountBase's BankAddress.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(870, "Адрес_банка", "________________"), global::Documents.Caption("", true)]
        protected global::App.Adapters.XmlFieldElement BankAddress;
        
        /// <summary>
        /// The entries cover every attribute number from 863 to 870.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                863,
                864,
                865,
                864,
                865,
                866,
                867,
                868,
                869,
                870};
        
        /// <summary>
        /// Nothing is numbered here, because each field's number is already in its attribute; the
        /// constructor only passes two resource strings and ToggleState.Off to the base.
        /// </summary>
        public BankDetails() : 
                base(global::App.Resources.StringTable.EZH(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.EZh())
        {
        }
    }
}
