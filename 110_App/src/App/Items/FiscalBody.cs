/*
 * Fiscal-body party form. The constructor sets owners 139 for the name, 138 for the address and
 * 434 for the genitive name. GetFieldIds returns the shared static array holding those three
 * numbers.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    [Documents.Caption("Фискальный орган", "Фискальный_орган")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class FiscalBody : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return FiscalBody.FieldIds;
        }

        public FiscalBody()
            : base(App.Resources.StringTable.FiscalBodyName(), App.Appointments.ToggleState.On, App.Resources.StringTable.FiscalBodyTitle())
        {
            this.PartyName.SetOwner(139);
            this.Address.SetOwner(138);
            this.GenitiveName.SetOwner(434);
        }

        /// <summary>
        /// Listed in SetOwner order, name first even though its number is higher.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            139L, 138L, 434L
        };
    }
}
