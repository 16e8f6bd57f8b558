/*
 * An account sheet on ClosableAccountBase whose caption sets BeginGroup. The constructor numbers
 * eight inherited fields and leaves ClosingDate without one, and FieldIds lists those eight in
 * assignment order.
 */
#pragma warning disable
namespace AddressSheets
{
    [global::Documents.Caption("Основной расчетный счет", "Счета.Основной", BeginGroup = true)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class MainAccount : global::App.Items.ClosableAccountBase
    {
        
        /// <summary>
        /// BankOgrn's 546 comes before the INN and KPP numbers 417 and 418, matching the
        /// constructor's order.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                37,
                14,
                35,
                55,
                56,
                546,
                417,
                418};
        
        public MainAccount() : 
                base(global::App.Resources.StringTable.EZD(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eaO())
        {
            this.Number.a(37);
            this.BankName.a(14);
            this.BankAddress.a(35);
            this.CorrespondentAccount.a(55);
            this.Bik.a(56);
            this.BankOgrn.a(546);
            this.BankInn.a(417);
            this.BankKpp.a(418);
        }
    }
}
