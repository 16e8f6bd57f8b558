/*
 * A home address sheet on AddressBase. The constructor gives four inherited fields the numbers
 * listed in FieldIds, in a different order from that list, and then calls Elements().
 */
#pragma warning disable
namespace App.Items
{
    [global::Documents.Caption("Домашний адрес", "Дом_адрес")]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class HomeAddress : global::App.Calendar.Refresh.AddressBase
    {
        
        protected internal static long[] FieldIds = new long[] {
                405L,
                406L,
                407L,
                408L};
        
        public HomeAddress() : 
                base(global::App.Resources.StringTable.ear(), global::App.Appointments.ToggleState.Off, global::App.Resources.StringTable.eaS())
        {
            this.achn.a(405);
            this.CityField.a(407);
            this.StreetField.a(408);
            // RegionField gets 406, the second entry in FieldIds, even though it is set last and
            // just before Elements() runs.
            this.RegionField.a(406);
            this.Elements();
        }
    }
}
