/*
 * Abstract base for simple party subforms that share a name, a genitive name and an address. The
 * attributes carry id 0. Each subclass here sets the three owner numbers in its constructor and
 * returns them from its own static FieldIds through GetFieldIds.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public abstract class PartyBase : Addresses.BaseForm
    {
        [App.Reporting2.FormField(0L, "Имя", "________________")]
        [Documents.Caption("Имя")]
        protected App.Adapters.XmlFieldElement PartyName;

        [App.Reporting2.FormField(0L, "Имя.Род", "________________")]
        [Documents.Caption("Имя (род. падеж)")]
        protected App.Adapters.XmlFieldElement GenitiveName;

        [App.Reporting2.FormField(0L, "Адрес", "________________")]
        [Documents.Caption("Адрес")]
        protected App.Adapters.XmlFieldElement Address;

        public PartyBase(string name, App.Appointments.ToggleState state, string title)
            : base(name, state, title)
        {
        }
    }
}
