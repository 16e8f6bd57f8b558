/*
 * Authorized-body party form. The constructor gives the inherited name, address and genitive-name
 * fields owners 30, 12 and 435. GetFieldIds returns the shared static array of those numbers, so
 * writing into the result changes it for every instance.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    [Documents.Caption("Уполномоченный орган", "Уполномоченный_орган")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class AuthorizedBody : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return AuthorizedBody.FieldIds;
        }

        public AuthorizedBody()
            : base(App.Resources.StringTable.AuthorizedBodyName(), App.Appointments.ToggleState.On, App.Resources.StringTable.AuthorizedBodyTitle())
        {
            this.PartyName.SetOwner(30);
            this.Address.SetOwner(12);
            this.GenitiveName.SetOwner(435);
        }

        /// <summary>
        /// Same order as the SetOwner calls: name, address, genitive.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            30L, 12L, 435L
        };
    }
}
