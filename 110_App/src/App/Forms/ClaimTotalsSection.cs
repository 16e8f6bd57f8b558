/*
 * Writes a totals summary into six XML fields and is merged last into each creditor section.
 * Counts become text through Conversions.ToString, and the two sums come from the summary's own
 * text-formatting methods. ApplyValue ignores its argument and reads only the summary given to the
 * constructor.
 */
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace App.Forms;

[ComVisible(true)]
public class ClaimTotalsSection : ContainerElement
{
	/// <summary>
	/// Assigned only in the constructor; it must be non-null when ApplyValue runs.
	/// </summary>
	private TotalsSummary _totals;

	[Element("creditor_count", "")]
	protected XmlFieldElement CreditorCount;

	[Element("claim_count", "")]
	protected XmlFieldElement ClaimCount;

	[Element("sum_paid", "")]
	protected XmlFieldElement SumPaid;

	[Element("sum_rest", "")]
	protected XmlFieldElement SumRest;

	[Element("excluded_count", "")]
	protected XmlFieldElement ExcludedCount;

	[Element("paidoff_count", "")]
	protected XmlFieldElement PaidOffCount;

	public ClaimTotalsSection(TotalsSummary aa)
		: base(StringTable.ClaimTotalsTag(), ToggleState.Off)
	{
		_totals = aa;
	}

	protected override void ApplyValue(object aa)
	{
		CreditorCount.SetValue(Conversions.ToString(_totals.StartYear));
		ClaimCount.SetValue(Conversions.ToString(_totals.EndYear));
		SumPaid.SetValue(_totals.TotalText());
		SumRest.SetValue(_totals.AverageText());
		ExcludedCount.SetValue(Conversions.ToString(_totals.PageNumber));
		PaidOffCount.SetValue(Conversions.ToString(_totals.PageSize));
	}
}
