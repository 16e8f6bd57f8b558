/*
 * Abstract insurer subform with insurer and requisites fields. Both are declared through Element
 * attributes, which carry no numeric id. Its ApplyValue only forwards to the base, so it behaves
 * exactly like BaseForm.ApplyValue.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public abstract class InsurerForm : Addresses.BaseForm
    {
        [App.Appointments.Element("Страховщик", "________")]
        [Documents.Caption("Страховщик")]
        protected App.Adapters.XmlFieldElement Insurer;

        [App.Appointments.Element("Реквизиты", "________")]
        [Documents.Caption("Реквизиты")]
        protected App.Adapters.XmlFieldElement Requisites;

        public InsurerForm(string name, App.Appointments.ToggleState state, string title)
            : base(name, state, title)
        {
        }

        protected override void ApplyValue(object value)
        {
            base.ApplyValue(RuntimeHelpers.GetObjectValue(value));
        }
    }
}
