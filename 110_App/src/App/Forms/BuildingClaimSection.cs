/*
 * Fills one report row from a ReportRow given to the constructor; ApplyValue ignores its argument
 * and copies eleven row values into the XML fields bound by their Element attributes. The key,
 * creation date and inclusion flag are turned into text with the Visual Basic conversion helpers,
 * and the other values are passed unchanged. CreditorSection creates one instance for each item
 * summary of a snapshot.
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
public class BuildingClaimSection : ContainerElement
{
	/// <summary>
	/// Assigned only in the constructor and read in ApplyValue, so it must be non-null before the
	/// element is applied.
	/// </summary>
	private ReportRow _row;

	[Element("num_line", "")]
	protected XmlFieldElement LineNumber;

	[Element("date", "")]
	protected XmlFieldElement Date;

	[Element("creditor_number", "")]
	protected XmlFieldElement CreditorNumber;

	[Element("number", "")]
	protected XmlFieldElement ClaimStatusCatalog;

	[Element("grounds", "")]
	protected XmlFieldElement Grounds;

	[Element("building_info", "")]
	protected XmlFieldElement BuildingInfo;

	[Element("building_sum_paid", "")]
	protected XmlFieldElement BuildingSumPaid;

	[Element("building_sum_rest", "")]
	protected XmlFieldElement BuildingSumRest;

	[Element("reason", "")]
	protected XmlFieldElement Reason;

	[Element("change_grounds", "")]
	protected XmlFieldElement ChangeGrounds;

	[Element("show", "")]
	protected XmlFieldElement Show;

	public BuildingClaimSection(ReportRow aa)
		: base(StringTable.BuildingClaimTag(), ToggleState.Off)
	{
		_row = aa;
	}

	/// <summary>
	/// The argument is not used; every value comes from _row.
	/// </summary>
	protected override void ApplyValue(object aa)
	{
		LineNumber.SetValue(Conversions.ToString(_row.Key));
		Date.SetValue(Conversions.ToString(_row.CreatedAt));
		CreditorNumber.SetValue(_row.Name);
		ClaimStatusCatalog.SetValue(_row.DisplayId);
		Grounds.SetValue(_row.Code);
		BuildingInfo.SetValue(_row.Kind);
		BuildingSumPaid.SetValue(_row.AmountText);
		BuildingSumRest.SetValue(_row.BalanceText);
		Reason.SetValue(_row.Note);
		ChangeGrounds.SetValue(_row.Comment);
		Show.SetValue(Conversions.ToString(_row.IsIncluded));
	}
}
