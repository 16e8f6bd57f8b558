/*
 * Maps the actual-address section onto its report columns. The constructor gives codes to the
 * city, street and region fields. ApplyValue then fills the index, region, city and street fields
 * from the first report row through ApplyBankField.
 */
using App.Appointments;
using App.Items;
using App.Resources;
using Documents;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace AddressSheets;


[Caption("Фактический адрес", "Почт_адрес")]
[ComVisible(true)]
public class ActualAddressSheet : AccountSectionBase
{
	/// <summary>
	/// These are the same three codes the constructor assigns. The index field keeps the code 0
	/// that AccountSectionBase sets.
	/// </summary>
	protected internal static long[] ActualAddressCodes = new long[3] { 305L, 306L, 307L };

	public ActualAddressSheet()
		: base(StringTable.ActualAddressKey(), ToggleState.Off, StringTable.ActualAddressSheetTitle())
	{
		CityField.SetCode((object)306);
		StreetField.SetCode((object)307);
		RegionField.SetCode((object)305);
	}

	protected override void ApplyValue(object o)
	{
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.ActualIndexColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.ActualRegionColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.ActualCityColumn());
		ApplyBankField(RuntimeHelpers.GetObjectValue(o), StringTable.ActualStreetColumn());
	}
}
