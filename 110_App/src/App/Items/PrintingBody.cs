/*
 * Printing-body party form. The constructor sets owners 24, 5 and 432 on the inherited name,
 * address and genitive-name fields. GetFieldIds returns the shared static array with those
 * numbers.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    // Печатный орган
    [Documents.Caption("Печатный орган", "Газета")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class PrintingBody : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return PrintingBody.FieldIds;
        }

        public PrintingBody()
            : base(App.Resources.StringTable.PrintingBodyName(), App.Appointments.ToggleState.On, App.Resources.StringTable.PrintingBodyTitle())
        {
            this.PartyName.SetOwner(24);
            this.Address.SetOwner(5);
            this.GenitiveName.SetOwner(432);
        }

        /// <summary>
        /// Kept in SetOwner order, so the address number 5 stays second.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            24L, 5L, 432L
        };
    }
}
