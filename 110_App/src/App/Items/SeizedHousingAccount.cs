/*
 * An account sheet for seized housing, built like PledgeAccount on BankAccountBase. Its four
 * fields are numbered 885 to 888, in FieldIds order.
 */
#pragma warning disable
namespace App.Items
{
    [global::Documents.Caption("Счет (изъятое жилье)", "Счета.Изъятое_жилье")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class SeizedHousingAccount : global::App.Rendering.BankAccountBase
    {
        
        /// <summary>
        /// These four numbers follow directly after PledgeAccount's 881 to 884.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                885,
                886,
                887,
                888};
        
        public SeizedHousingAccount() : 
                base(global::App.Resources.StringTable.eaU(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eau())
        {
            this.Number.a(885);
            this.BankName.a(886);
            this.CorrespondentAccount.a(887);
            this.Bik.a(888);
        }
    }
}
