/*
 * Creditor subform. Its five fields carry id 0 in their attributes and get their real numbers from
 * SetOwner in the constructor; GetFieldIds reports the same numbers through FieldIds.
 * ApplyReferenceDefaults later converts each owner number to a Guid to find that field's flag row.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [Documents.Caption("Кредитор", "Кредитор")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Creditor2 : Addresses.BaseForm
    {
        [App.Reporting2.FormField(0L, "Имя", "________________")]
        [Documents.Caption("Имя")]
        protected App.Adapters.XmlFieldElement Name7;

        [App.Reporting2.FormField(0L, "Имя.Род", "________________")]
        [Documents.Caption("Имя (род. падеж)")]
        protected App.Adapters.XmlFieldElement GenitiveName;

        [App.Reporting2.FormField(0L, "Кредитор_или_руководитель.Дат", "________________")]
        [Documents.Caption("Кредитор/руководитель кредитора (дат. падеж)")]
        protected App.Adapters.XmlFieldElement DativeName;

        [App.Reporting2.FormField(0L, "Адрес", "________________")]
        [Documents.Caption("Адрес")]
        protected App.Adapters.XmlFieldElement Address;

        [App.Reporting2.FormField(0L, "Список_требований_кредитора", "________________")]
        [Documents.Caption("Список требований кредитора")]
        protected App.Adapters.XmlFieldElement ClaimsList;

        /// <summary>
        /// Returns the shared static array itself, so a caller that writes into it changes it for
        /// every Creditor2.
        /// </summary>
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return Creditor2.FieldIds;
        }

        /// <summary>
        /// The base constructor must already have created the field objects, because they are used
        /// here. Name and title both use CreditorName.
        /// </summary>
        public Creditor2()
            : base(App.Resources.StringTable.CreditorName(), App.Appointments.ToggleState.On, App.Resources.StringTable.CreditorName())
        {
            this.Name7.SetOwner(156);
            this.GenitiveName.SetOwner(627);
            this.DativeName.SetOwner(634);
            this.Address.SetOwner(157);
            this.ClaimsList.SetOwner(718);
        }

        /// <summary>
        /// Keep this in step with the SetOwner calls: the same five numbers in the same order.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            156L, 627L, 634L, 157L, 718L
        };
    }
}
