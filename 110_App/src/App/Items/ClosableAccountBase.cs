/*
 * An abstract layer over BankAccountBase that adds five bank-detail fields: closing date, INN,
 * KPP, OGRN and address. Each field is tagged with a form-field attribute and a caption. The class
 * holds no other state, and its constructor hands the name, toggle state and caption straight to
 * the base.
 */
#pragma warning disable
namespace App.Items
{
    
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public abstract class ClosableAccountBase : global::App.Rendering.BankAccountBase
    {
        
        /// <summary>
        /// Every field here has 0 as the attribute's first argument; derived sheets pass numbers to
        /// a(...) in their constructors instead, as DepositAccount does for all five.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(0, "Дата_закрытия", "________________"), global::Documents.Caption("Дата закрытия")]
        protected global::App.Adapters.XmlFieldElement ClosingDate;
        
        [global::App.Reporting2.FormFieldAttribute(0, "ИНН_банка", "________________"), global::Documents.Caption("ИНН банка")]
        protected global::App.Adapters.XmlFieldElement BankInn;
        
        [global::App.Reporting2.FormFieldAttribute(0, "КПП_банка", "________________"), global::Documents.Caption("КПП банка")]
        protected global::App.Adapters.XmlFieldElement BankKpp;
        
        [global::App.Reporting2.FormFieldAttribute(0, "ОГРН_банка", "________________"), global::Documents.Caption("ОГРН банка")]
        protected global::App.Adapters.XmlFieldElement BankOgrn;
        
        /// <summary>
        /// BankAddress is the only field here with an empty caption and true as the caption's
        /// second argument.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(0, "Адрес_банка", "________________"), global::Documents.Caption("", true)]
        protected global::App.Adapters.XmlFieldElement BankAddress;
        
        public ClosableAccountBase(string name, global::App.Appointments.ToggleState state, string caption) : 
                base(name, state, caption)
        {
        }
    }
}
