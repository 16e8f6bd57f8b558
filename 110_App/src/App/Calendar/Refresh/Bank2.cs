/*
 * Bank subform with fields for name, genitive name, address and postal address. Their numbers come
 * from the FormField attributes, not from SetOwner calls. The form starts On and keeps the
 * inherited GetFieldIds, which returns null.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [Documents.Caption("Банк", "Банк")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Bank2 : Addresses.BaseForm
    {
        [App.Reporting2.FormField(23L, "Имя", "________________")]
        [Documents.Caption("Имя")]
        protected App.Adapters.XmlFieldElement Name10;

        [App.Reporting2.FormField(431L, "Имя.Род", "________________")]
        [Documents.Caption("Имя (род. падеж)")]
        protected App.Adapters.XmlFieldElement GenitiveName;

        [App.Reporting2.FormField(3L, "Адрес", "________________")]
        [Documents.Caption("Адрес")]
        protected App.Adapters.XmlFieldElement Address;

        [App.Reporting2.FormField(857L, "Почтовый_адрес", "________________")]
        [Documents.Caption("Почтовый адрес")]
        protected App.Adapters.XmlFieldElement PostalAddress;

        public Bank2()
            : base(App.Resources.StringTable.BankName(), App.Appointments.ToggleState.On, App.Resources.StringTable.BankTitle())
        {
        }

        /// <summary>
        /// Holds the four attribute ids. Address (3) comes before the genitive name (431), so the
        /// order here differs from the declaration order.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            23L, 3L, 431L, 857L
        };
    }
}
