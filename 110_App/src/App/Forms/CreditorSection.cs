/*
 * Builds the report block for one creditor snapshot. Header fields come from the snapshot header,
 * then child elements are merged in a fixed order: one ClaimLineSection per line summary, one
 * BuildingClaimSection per item summary, one ClaimReturnSection per posting, and a single
 * ClaimTotalsSection at the end. The index given to the constructor is the creditor's 1-based
 * position assigned by RegistryHeaderSection.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace App.Forms;

[ComVisible(true)]
public class CreditorSection : ContainerElement
{
	private DocumentSnapshot _snapshot;

	/// <summary>
	/// The 1-based position from RegistryHeaderSection, written as text to the index field.
	/// </summary>
	private int _index;

	[Element("name", "")]
	protected XmlFieldElement Name6;

	[Element("address", "")]
	protected XmlFieldElement Address;

	[Element("number", "")]
	protected XmlFieldElement Number;

	[Element("nameaddress", "")]
	protected XmlFieldElement NameAddress;

	[Element("index", "")]
	protected XmlFieldElement CaseRepository;

	public CreditorSection(DocumentSnapshot aa, int ab)
		: base(StringTable.CreditorSectionTag(), ToggleState.Off)
	{
		_snapshot = aa;
		_index = ab;
	}

	protected override void ApplyValue(object aa)
	{
		Name6.SetValue(_snapshot.Header().CreditorName);
		Address.SetValue(_snapshot.Header().Address);
		Number.SetValue(Conversions.ToString(_snapshot.Header().Number));
		NameAddress.SetValue(_snapshot.Header().CreditorName);
		CaseRepository.SetValue(Conversions.ToString(_index));
		// The combined name-address field gets the extra address appended only when ExtraAddress is
		// present.
		if (!string.IsNullOrEmpty(_snapshot.Header().ExtraAddress))
		{
			NameAddress.SetValue(Operators.ConcatenateObject(NameAddress.GetValue(), StringTable.LocalText487() + _snapshot.Header().ExtraAddress));
		}
		// Line summaries are merged first, before the item summaries and postings that follow.
		using (List<FilteredRecord>.Enumerator enumerator = _snapshot.BuildLineSummaries().GetEnumerator())
		{
			while (enumerator.MoveNext())
			{
				FilteredRecord current = enumerator.Current;
				Merge(new ClaimLineSection(current));
			}
		}
		using (List<ReportRow>.Enumerator enumerator2 = _snapshot.BuildItemSummaries().GetEnumerator())
		{
			while (enumerator2.MoveNext())
			{
				ReportRow current2 = enumerator2.Current;
				Merge(new BuildingClaimSection(current2));
			}
		}
		using List<LedgerEntry>.Enumerator enumerator3 = _snapshot.BuildPostings().GetEnumerator();
		while (enumerator3.MoveNext())
		{
			LedgerEntry current3 = enumerator3.Current;
			// Every return row gets the same snapshot header, which it uses to format its claim
			// numbers.
			Merge(new ClaimReturnSection(current3, _snapshot.Header()));
		}
		// A single totals element is added after all the row elements.
		Merge(new ClaimTotalsSection(_snapshot.BuildTotals()));
	}
}
