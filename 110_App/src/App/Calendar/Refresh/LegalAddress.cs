/*
 * Declares six legal-address fields that the secondary settlement account and the deposit account
 * merge as their address subsection. Each field takes its code, output name and placeholder from
 * its FormField attribute, and the class adds no behaviour beyond passing the key and title to
 * BaseForm.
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
public class LegalAddress : BaseForm
{
	/// <summary>
	/// Holds the same six codes as the field attributes, 583 to 588, in declaration order.
	/// </summary>
	protected internal static long[] AddressCodes = new long[6] { 583L, 584L, 585L, 586L, 587L, 588L };

	[FormField(583L, "Индекс", "________")]
	[Caption("Индекс")]
	protected XmlFieldElement IndexField;

	[FormField(584L, "Регион", "________")]
	[Caption("Регион")]
	protected XmlFieldElement RegionField;

	[FormField(585L, "Город", "г. ______")]
	[Caption("Город")]
	protected XmlFieldElement CityField;

	[FormField(586L, "Улица", "________________________")]
	[Caption("Улица")]
	protected XmlFieldElement StreetField;

	[FormField(587L, "Полный", "________________________")]
	[Caption("", true)]
	protected XmlFieldElement FullAddressField;

	[FormField(588L, "Полный_новый", "________________________")]
	[Caption("Полный (новый формат)")]
	protected XmlFieldElement FullAddressNewField;

	public LegalAddress()
		: base(StringTable.LegalAddressKey(), ToggleState.Off, StringTable.LegalAddressTitle())
	{
	}
}
