/*
 * Declares the counterparty form. Its three protected text fields carry FormField id 0, and the
 * constructor instead ties them to owner ids 735, 736 and 856, the same values GetFieldIds returns
 * from FieldIds.
 */
using Addresses;
using App.Adapters;
using App.Appointments;
using App.Reporting2;
using App.Resources;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh
{
    [DataSign("Контрагент", "Контрагент")]
    [ComVisible(true)]
    public class CounterpartyRecord : BaseForm
    {
        [FormField(0L, "Имя", "________________"), DataSign("Имя")]
        protected XmlFieldElement Name9;

        [FormField(0L, "Адрес", "________________"), DataSign("Адрес")]
        protected XmlFieldElement Address;

        [FormField(0L, "Эл_почта", "________________"), DataSign("Электронная почта")]
        protected XmlFieldElement Email;
        protected internal static long[] FieldIds = new long[]
        {
        735L,
        736L,
        856L
        };

        public override long[] GetFieldIds()
        {
            return FieldIds;
        }

        public CounterpartyRecord() : base(StringTable.CounterpartyTitle(), ToggleState.On, StringTable.CounterpartyTitle())
        {
            // Name9, Address and Email are never assigned in this class, so they must already
            // exist when this body runs or SetOwner throws.
            this.Name9.SetOwner(735);
            this.Address.SetOwner(736);
            this.Email.SetOwner(856);
        }
    }
}
