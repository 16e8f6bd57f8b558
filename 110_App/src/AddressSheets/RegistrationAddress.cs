/*
 * An address sheet on AccountSectionBase shaped like ActualAddress. The constructor passes
 * resource strings and ToggleState.Off to the base, gives 0 to achn, a, B and b, and then calls
 * e(). ApplyValue runs ApplyBankField four times with one value.
 */
#pragma warning disable
namespace AddressSheets
{
    [global::Documents.Caption("Адрес регистрации", "Рег_адрес")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RegistrationAddress : global::App.Items.AccountSectionBase
    {
        
        public RegistrationAddress() : 
                base(global::App.Resources.StringTable.eaZ(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eaz())
        {
            // Every member gets 0 here, where ActualAddress gives B, b and a distinct numbers; e()
            // runs only after all four are set.
            this.achn.a(0);
            this.a.a(0);
            this.B.a(0);
            this.b.a(0);
            this.e();
        }
        
        protected override void ApplyValue(object value)
        {
            // The four keys differ from those in ActualAddress, and each call gets the same value.
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.ach());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.acI());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.aci());
            this.ApplyBankField(System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value), global::App.Resources.StringTable.acJ());
        }
    }
}
