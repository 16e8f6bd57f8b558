/*
 * A six-field legal-address layout with codes 489 to 492 and 589 to 590, which
 * CurrentSettlementAccount merges as its address subsection. Apart from the key and title,
 * everything comes from the FormField and Caption attributes.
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
public class LegalAddressSecondary : BaseForm
{
	/// <summary>
	/// CurrentSettlementAccount.Elements appends this array, which is how these codes reach
	/// Company.GetFieldIds.
	/// </summary>
	protected internal static long[] AddressCodes = new long[6] { 489L, 490L, 491L, 492L, 589L, 590L };

	[FormField(489L, "Индекс", "________")]
	[Caption("Индекс")]
	protected XmlFieldElement IndexField;

	[FormField(490L, "Регион", "________")]
	[Caption("Регион")]
	protected XmlFieldElement RegionField;

	[FormField(491L, "Город", "г. ______")]
	[Caption("Город")]
	protected XmlFieldElement CityField;

	[FormField(492L, "Улица", "________________________")]
	[Caption("Улица")]
	protected XmlFieldElement StreetField;

	[FormField(589L, "Полный", "________________________")]
	[Caption("", true)]
	protected XmlFieldElement FullAddressField;

	[FormField(590L, "Полный_новый", "________________________")]
	[Caption("Полный (новый формат)")]
	protected XmlFieldElement FullAddressNewField;

	public LegalAddressSecondary()
		: base(StringTable.LegalAddressKey(), ToggleState.Off, StringTable.LegalAddressTitle())
	{
	}
}
