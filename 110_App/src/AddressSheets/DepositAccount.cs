/*
 * An account sheet on ClosableAccountBase that numbers all nine of its inherited fields,
 * ClosingDate and BankOgrn included. After those assignments it passes a new LegalAddressExtended
 * to the inherited A.
 */
#pragma warning disable
namespace AddressSheets
{
    [global::Documents.Caption("Счет для задатков", "Счета.Задатки")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DepositAccount : global::App.Items.ClosableAccountBase
    {
        
        /// <summary>
        /// Holds the nine numbers the constructor assigns, though the constructor gives 767 to
        /// CorrespondentAccount before it gives 766 to Bik.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                763,
                764,
                765,
                766,
                767,
                768,
                769,
                771,
                772};
        
        public DepositAccount() : 
                base(global::App.Resources.StringTable.EZe(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eap())
        {
            this.Number.a(763);
            this.BankName.a(764);
            this.BankAddress.a(765);
            this.CorrespondentAccount.a(767);
            this.Bik.a(766);
            this.BankInn.a(768);
            this.BankKpp.a(769);
            this.BankOgrn.a(772);
            this.ClosingDate.a(771);
            this.A(new global::App.Calendar.Refresh.LegalAddressExtended());
        }
    }
}
