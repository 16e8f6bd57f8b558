/*
 * An account sheet on ClosableAccountBase whose constructor gives seven inherited fields their
 * numbers, the same seven listed in FieldIds. It is the only sheet in this code that passes
 * ToggleState.On to its base.
 */
#pragma warning disable
namespace AddressSheets
{
    [global::Documents.Caption("Неосновной расчетный счет", "Счета.Неосновной")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class AdditionalAccount : global::App.Items.ClosableAccountBase
    {
        
        /// <summary>
        /// These follow the order of the assignments below; ClosingDate and BankOgrn get no number
        /// in this sheet.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                273,
                274,
                275,
                280,
                279,
                414,
                415};
        
        public AdditionalAccount() : 
                base(global::App.Resources.StringTable.EZd(), global::App.Appointments.ToggleState.On, global::App.Resources.StringTable.eao())
        {
            this.Number.a(273);
            this.BankName.a(274);
            this.BankAddress.a(275);
            this.CorrespondentAccount.a(280);
            this.Bik.a(279);
            this.BankInn.a(414);
            this.BankKpp.a(415);
        }
    }
}
