/*
 * An address sheet on AccountSectionBase. The constructor passes two resource strings and
 * ToggleState.Off to the base, then gives the numbers 306, 307 and 305 to its members B, b and a.
 * ApplyValue pushes each incoming value through ApplyBankField under four different keys.
 */
#pragma warning disable
namespace AddressSheets
{
    [global::Documents.Caption("Адрес фактический", "Факт_адрес")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ActualAddress : global::App.Items.AccountSectionBase
    {
        
        public ActualAddress() : 
                base(global::App.Resources.StringTable.eBA(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eBa())
        {
            this.B.a(306);
            this.b.a(307);
            this.a.a(305);
        }
        
        protected override void ApplyValue(object value)
        {
            // All four calls run in the order shown and receive the same value; only the
            // resource-string key differs.
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.acj());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.acK());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.ack());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.acL());
        }
    }
}
