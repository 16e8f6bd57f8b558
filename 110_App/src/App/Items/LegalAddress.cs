/*
 * A legal address sheet on AddressBase. Like HomeAddress, the constructor gives four inherited
 * fields their numbers and then calls Elements().
 */
#pragma warning disable
namespace App.Items
{
    [global::Documents.Caption("Юридический адрес", "Юр_адрес")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class LegalAddress : global::App.Calendar.Refresh.AddressBase
    {
        
        /// <summary>
        /// The list is ascending, while the constructor gives 49 to achn and 47 to StreetField.
        /// </summary>
        protected internal static long[] FieldIds = new long[] {
                47L,
                48L,
                49L};
        
        public LegalAddress() : 
                base(global::App.Resources.StringTable.EZa(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eaR())
        {
            this.achn.a(49);
            this.CityField.a(48);
            this.StreetField.a(47);
            this.RegionField.a(562);
            this.Elements();
        }
    }
}
