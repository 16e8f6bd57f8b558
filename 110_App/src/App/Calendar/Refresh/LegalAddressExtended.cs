/*
 * Uses the same six-field legal-address layout as LegalAddress, but with codes 592 to 597, and
 * MainSettlementAccount merges it as its address subsection. It passes BaseForm the same key and
 * title as LegalAddress, so only the codes tell the two apart.
 */
using App.Reporting2;
using App.Adapters;
using App.Appointments;
using App.Resources;
using Addresses;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh;


[Caption("Юридический адрес", "Юр_адрес")]
[ComVisible(true)]
public class LegalAddressExtended : BaseForm
{
	/// <summary>
	/// Matches the FormField codes of the six fields below, in declaration order.
	/// </summary>
	protected internal static long[] AddressCodes = new long[6] { 592L, 593L, 594L, 595L, 596L, 597L };

	[FormField(592L, "Индекс", "________")]
	[Caption("Индекс")]
	protected XmlFieldElement IndexField;

	[FormField(593L, "Регион", "________")]
	[Caption("Регион")]
	protected XmlFieldElement RegionField;

	[FormField(594L, "Город", "г. ______")]
	[Caption("Город")]
	protected XmlFieldElement CityField;

	[FormField(595L, "Улица", "________________________")]
	[Caption("Улица")]
	protected XmlFieldElement StreetField;

	[FormField(596L, "Полный", "________________________")]
	[Caption("", true)]
	protected XmlFieldElement FullAddressField;

	[FormField(597L, "Полный_новый", "________________________")]
	[Caption("Полный (новый формат)")]
	protected XmlFieldElement FullAddressNewField;

	public LegalAddressExtended()
		: base(StringTable.LegalAddressKey(), ToggleState.Off, StringTable.LegalAddressTitle())
	{
	}
}
