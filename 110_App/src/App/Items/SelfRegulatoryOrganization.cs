/*
 * Party form for the self-regulatory organization. The constructor assigns owners 163, 164 and 436
 * to the name, address and genitive-name fields. GetFieldIds returns the single static array that
 * lists those numbers.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    // Саморегулируемая организация
    [Documents.Caption("Саморегулируемая организация", "СРО")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class SelfRegulatoryOrganization : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return SelfRegulatoryOrganization.FieldIds;
        }

        public SelfRegulatoryOrganization()
            : base(App.Resources.StringTable.SroName(), App.Appointments.ToggleState.On, App.Resources.StringTable.SroTitle())
        {
            this.PartyName.SetOwner(163);
            this.Address.SetOwner(164);
            this.GenitiveName.SetOwner(436);
        }

        /// <summary>
        /// Name, address, genitive, matching the order of the SetOwner calls.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            163L, 164L, 436L
        };
    }
}
