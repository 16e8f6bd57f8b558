/*
 * An SRO membership form with six fields whose attribute numbers match FieldIds entry for entry,
 * in the same order. It has no ApplyValue of its own. Manager2 attaches an instance and adds these
 * numbers to its list.
 */
#pragma warning disable
namespace App.Rendering
{
    [global::Documents.Caption("Сведения о членстве в СРО", "Сро")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class SroMembership : global::Addresses.BaseForm
    {
        
        [global::App.Reporting2.FormFieldAttribute(286, "Наименование", "________"), global::Documents.Caption("Наименование")]
        protected global::App.Adapters.XmlFieldElement OrganizationName;
        
        /// <summary>
        /// According to its caption, this field holds either the short name or the full name in the
        /// genitive case.
        /// </summary>
        [global::App.Reporting2.FormFieldAttribute(622, "Сокр_наименование", "________"), global::Documents.Caption("Сокращенное наименование/полное в р.п.")]
        protected global::App.Adapters.XmlFieldElement ShortName;
        
        [global::App.Reporting2.FormFieldAttribute(287, "Адрес", "________"), global::Documents.Caption("Адрес")]
        protected global::App.Adapters.XmlFieldElement Address;
        
        [global::App.Reporting2.FormFieldAttribute(288, "Регистрационные_сведения", "________________"), global::Documents.Caption("Регистрационные сведения")]
        protected global::App.Adapters.XmlFieldElement RegistrationDetails;
        
        [global::App.Reporting2.FormFieldAttribute(517, "ИНН", "________"), global::Documents.Caption("ИНН")]
        protected global::App.Adapters.XmlFieldElement Inn;
        
        [global::App.Reporting2.FormFieldAttribute(518, "ОГРН", "________"), global::Documents.Caption("ОГРН")]
        protected global::App.Adapters.XmlFieldElement Ogrn;
        
        /// <summary>
        /// Manager2.GetFieldIds appends these right after the passport numbers.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                286,
                622,
                287,
                288,
                517,
                518};
        
        /// <summary>
        /// Only calls the base with two resource strings and ToggleState.Off; nothing is numbered
        /// here, because the numbers sit in the attributes.
        /// </summary>
        public SroMembership() : 
                base(global::App.Resources.StringTable.EZG(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.EZg())
        {
        }
    }
}
