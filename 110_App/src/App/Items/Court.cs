/*
 * Court party form. The constructor gives the name, address and genitive-name fields owners 397,
 * 398 and 430. GetFieldIds hands back the one static FieldIds array rather than a copy.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    // Суд
    [Documents.Caption("Cуд", "Суд")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Court : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return App.Items.Court.FieldIds;
        }

        public Court()
            : base(App.Resources.StringTable.CourtName(), App.Appointments.ToggleState.On, App.Resources.StringTable.CourtTitle())
        {
            this.PartyName.SetOwner(397);
            this.Address.SetOwner(398);
            this.GenitiveName.SetOwner(430);
        }

        /// <summary>
        /// Name, address, genitive: the order of the SetOwner calls.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            397L, 398L, 430L
        };
    }
}
