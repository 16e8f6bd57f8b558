/*
 * Fills one report row from a ledger entry and uses the claim header of the same snapshot to build
 * formatted claim numbers. Some fields are written only under conditions, so for some entries they
 * are left unset. CreditorSection creates one instance for each posting and gives every instance
 * that snapshot's header.
 */
using System;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace App.Forms;

[ComVisible(true)]
public class ClaimReturnSection : ContainerElement
{
	private LedgerEntry _entry;

	/// <summary>
	/// Provides the header number that prefixes both formatted claim numbers.
	/// </summary>
	private global::CreditorRegistry.ClaimHeaderDataSet.ClaimHeaderRow _header;

	[Element("num_line", "")]
	protected XmlFieldElement LineNumber;

	[Element("creditor_number", "")]
	protected XmlFieldElement ClaimRecord;

	[Element("claim_number", "")]
	protected XmlFieldElement ClaimCreditor;

	[Element("date_in", "")]
	protected XmlFieldElement ClaimReturn;

	[Element("ret_date", "")]
	protected XmlFieldElement AccountChange;

	[Element("ret_grounds", "")]
	protected XmlFieldElement BuildingClaim;

	[Element("exclude_date", "")]
	protected XmlFieldElement ClaimTotals;

	[Element("exclude_grounds", "")]
	protected XmlFieldElement ExcludeGrounds;

	[Element("change_grounds", "")]
	protected XmlFieldElement ChangeGrounds;

	[Element("show", "")]
	protected XmlFieldElement Show;

	public ClaimReturnSection(LedgerEntry aa, global::CreditorRegistry.ClaimHeaderDataSet.ClaimHeaderRow ab)
		: base(StringTable.ClaimReturnTag(), ToggleState.Off)
	{
		_entry = aa;
		_header = ab;
	}

	protected override void ApplyValue(object aa)
	{
		// An owner id of zero or less counts as absent and leaves the line number unset.
		if (_entry.OwnerId > 0L)
		{
			LineNumber.SetValue(Conversions.ToString(_entry.OwnerId));
		}
		// With no source name, the record field is built from the header number and the source id
		// through the shared claim number format. The claim field below uses the same format with
		// the entry number.
		if (string.IsNullOrEmpty(_entry.SourceName))
		{
			ClaimRecord.SetValue(string.Format(StringTable.ClaimNumberFormat(), _header.Number, _entry.SourceId));
		}
		else
		{
			ClaimRecord.SetValue(_entry.SourceName);
		}
		ClaimCreditor.SetValue(string.Format(StringTable.ClaimNumberFormat(), _header.Number, _entry.Number));
		// When an entry uses the alternative date, the in-date, return date and return grounds are
		// all left unset.
		if (!_entry.UsesAltDate)
		{
			ClaimReturn.SetValue(Conversions.ToString(_entry.CreatedOn));
			AccountChange.SetValue(Conversions.ToString(_entry.UpdatedOn));
			BuildingClaim.SetValue(_entry.Title);
		}
		// DateTime.MinValue means no scheduled date, so the exclude date is written only for a
		// real date.
		if (DateTime.Compare(_entry.ScheduledOn, DateTime.MinValue) != 0)
		{
			ClaimTotals.SetValue(Conversions.ToString(_entry.ScheduledOn));
		}
		// An empty or null remark leaves the exclude grounds unset.
		if (!string.IsNullOrEmpty(_entry.Remarks))
		{
			ExcludeGrounds.SetValue(_entry.Remarks);
		}
		ChangeGrounds.SetValue(_entry.Code);
		Show.SetValue(Conversions.ToString(_entry.IsEnabled));
	}
}
