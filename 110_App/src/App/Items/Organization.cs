/*
 * Organization party form. The name, address and genitive-name fields get owners 411, 412 and 433
 * in the constructor. GetFieldIds returns the same static array on every call.
 */
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Items
{
    [Documents.Caption("Организация", "Организация")]
    [ClassInterface(ClassInterfaceType.AutoDispatch), ComVisible(true)]
    public class Organization : App.Calendar.Refresh.PartyBase
    {
        [SpecialName]
        public override long[] GetFieldIds()
        {
            return Organization.FieldIds;
        }

        public Organization()
            : base(App.Resources.StringTable.OrganizationName(), App.Appointments.ToggleState.On, App.Resources.StringTable.OrganizationTitle())
        {
            this.PartyName.SetOwner(411);
            this.Address.SetOwner(412);
            this.GenitiveName.SetOwner(433);
        }

        /// <summary>
        /// Name, address, genitive: matches the SetOwner calls one for one.
        /// </summary>
        protected internal static long[] FieldIds = new long[]
        {
            411L, 412L, 433L
        };
    }
}
