/*
 * Tax-office party form that adds a Code field to the three inherited ones. The constructor sets
 * owners 57, 58 and 429 on the inherited fields and 410 on Code. GetFieldIds returns the shared
 * static array of all four.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    // Налоговая инспекция
    [Documents.Caption("Налоговая инспекция", "ИФНС")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class TaxOffice : App.Calendar.Refresh.PartyBase
    {
        /// <summary>
        /// Has id 0 like the inherited fields; its real number, 410, comes from SetOwner.
        /// </summary>
        [App.Reporting2.FormField(0L, "Код", "________________")]
        [Documents.Caption("Код")]
        protected App.Adapters.XmlFieldElement Code;

        [SpecialName]
        public override long[] GetFieldIds()
        {
            return TaxOffice.FieldIds;
        }

        public TaxOffice()
            : base(App.Resources.StringTable.TaxOfficeName(), App.Appointments.ToggleState.On, App.Resources.StringTable.TaxOfficeTitle())
        {
            this.PartyName.SetOwner(57);
            this.Address.SetOwner(58);
            this.GenitiveName.SetOwner(429);
            this.Code.SetOwner(410);
        }

        /// <summary>
        /// The three inherited numbers first, then Code's 410, as assigned in the constructor.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            57L, 58L, 429L, 410L
        };
    }
}
