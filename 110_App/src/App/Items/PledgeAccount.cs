/*
 * A pledge account sheet built directly on BankAccountBase, so it has only the four base fields.
 * The constructor numbers them 881 to 884, in FieldIds order.
 */
#pragma warning disable
namespace App.Items
{
    [global::Documents.Caption("Залоговый счет", "Счета.Залоги")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PledgeAccount : global::App.Rendering.BankAccountBase
    {
        
        protected internal static long[] FieldIds = new long[] {
                881,
                882,
                883,
                884};
        
        /// <summary>
        /// Passes ToggleState.Off, as every sheet here does except AdditionalAccount.
        /// </summary>
        public PledgeAccount() : 
                base(global::App.Resources.StringTable.eaT(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eat())
        {
            this.Number.a(881);
            this.BankName.a(882);
            this.CorrespondentAccount.a(883);
            this.Bik.a(884);
        }
    }
}
