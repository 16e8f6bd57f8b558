/*
 * An abstract base shared by the account sheets in this code, either directly or through
 * ClosableAccountBase. It holds number, bank name, correspondent account and BIK fields with
 * form-field attributes. It adds nothing else to BaseForm and passes the name, toggle state and
 * caption to it unchanged.
 */
#pragma warning disable
namespace App.Rendering
{
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    
    public abstract class BankAccountBase : global::Addresses.BaseForm
    {
        
        /// <summary>
        /// All four fields have 0 as the attribute's first argument; the derived sheets supply the
        /// real numbers through a(...) in their constructors.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(0, "Номер", "________________"), global::Documents.Caption("Номер")]
        protected global::App.Adapters.XmlFieldElement Number;
        
        [global::App.Reporting2.FormFieldAttribute(0, "Банк", "________________"), global::Documents.Caption("Наименование банка")]
        protected global::App.Adapters.XmlFieldElement BankName;
        
        [global::App.Reporting2.FormFieldAttribute(0, "КС_банка", "________________"), global::Documents.Caption("КС банка")]
        protected global::App.Adapters.XmlFieldElement CorrespondentAccount;
        
        [global::App.Reporting2.FormFieldAttribute(0, "БИК_банка", "________________"), global::Documents.Caption("БИК банка")]
        protected global::App.Adapters.XmlFieldElement Bik;
        
        /// <summary>
        /// Only forwards its arguments, so each derived sheet decides its own name, toggle state
        /// and caption.
        /// </summary>
        public BankAccountBase(string name, global::App.Appointments.ToggleState state, string caption) : 
                base(name, state, caption)
        {
        }
    }
}
