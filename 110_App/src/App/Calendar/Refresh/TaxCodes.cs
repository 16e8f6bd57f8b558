/*
 * Declares the seven registration-code fields of the company form (ИНН, КПП, ОКВЭД, ОКПО, ОГРН and
 * the two РЕГ Н numbers), all set up through FormField attributes. Company merges one instance as
 * a child section.
 */
using App.Reporting2;
using App.Adapters;
using App.Appointments;
using App.Resources;
using Addresses;
using Documents;
using System.Runtime.InteropServices;

namespace App.Calendar.Refresh;


[Caption("Учетные коды", "Коды")]
[ComVisible(true)]
public class TaxCodes : BaseForm
{
	/// <summary>
	/// Holds exactly the seven FormField codes below in declaration order, and Company.GetFieldIds
	/// always includes this array.
	/// </summary>
	protected internal static long[] TaxCodeList = new long[7] { 20L, 59L, 70L, 91L, 92L, 540L, 541L };

	[FormField(20L, "ИНН", "________________")]
	[Caption("", true)]
	protected XmlFieldElement InnField;

	[FormField(59L, "КПП", "____________")]
	[Caption("КПП")]
	protected XmlFieldElement KppField;

	[FormField(70L, "ОКВЕД", "____________")]
	[Caption("ОКВЭД")]
	protected XmlFieldElement OkvedField;

	[FormField(91L, "ОКПО", "____________")]
	[Caption("ОКПО")]
	protected XmlFieldElement OkpoField;

	[FormField(92L, "ОГРН", "____________")]
	[Caption("ОГРН")]
	protected XmlFieldElement OgrnField;

	[FormField(540L, "РЕГНФСС", "____________")]
	[Caption("РЕГ Н ФСС")]
	protected XmlFieldElement RegnfssField;

	[FormField(541L, "РЕГНПФР", "____________")]
	[Caption("РЕГ Н ПФР")]
	protected XmlFieldElement RegnpfrField;

	public TaxCodes()
		: base(StringTable.TaxCodesKey(), ToggleState.Off, StringTable.TaxCodesTitle())
	{
	}
}
