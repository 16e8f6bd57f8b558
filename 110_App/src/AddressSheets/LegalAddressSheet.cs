/*
 * Uses the same scheme as the actual-address sheet, but with legal-address codes and columns. The
 * constructor gives codes to city, street and region, and ApplyValue fills the four fields from
 * the first report row.
 */
using App.Appointments;
using App.Items;
using App.Resources;
using Documents;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AddressSheets;


[Caption("Юридический адрес", "Юр_адрес")]
[ComVisible(true)]
public class LegalAddressSheet : AccountSectionBase
{
	/// <summary>
	/// Lists exactly the codes the constructor assigns, and Company.GetFieldIds always adds them.
	/// </summary>
	protected internal static long[] LegalAddressCodes = new long[3] { 16L, 38L, 71L };

	public LegalAddressSheet()
		: base(StringTable.LegalAddressKey(), ToggleState.Off, StringTable.LegalAddressSheetTitle())
	{
		CityField.SetCode((object)16);
		StreetField.SetCode((object)71);
		RegionField.SetCode((object)38);
	}

	protected override void ApplyValue(object o)
	{
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.LegalIndexColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.LegalRegionColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.LegalCityColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.LegalStreetColumn());
	}
}
