/*
 * Fills the header of a period report from a PeriodReport. The dates, debtor name and unit fields
 * are always written, while the four registration and activity fields are written only when the
 * debtor's value is not null. The address is joined from four debtor parts, and one ReportItemRow
 * is merged for each report row.
 */
using AmaCore;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Reporting2;
using System.Runtime.InteropServices;

namespace App.Forms;


[ComVisible(true)]
public class ReportHeaderForm : ContainerElement
{
	[Element("pstart", "«__» _____ 20__ г.")]
	protected XmlFieldElement StartDateField;

	[Element("pfin", "«__» _____ 20__ г.")]
	protected XmlFieldElement FinishDateField;

	[Element("deptorname", "________________________")]
	protected XmlFieldElement DeptorNameField;

	[Element("okpo", "")]
	protected XmlFieldElement OkpoField;

	[Element("inn", "")]
	protected XmlFieldElement InnField;

	[Element("okved", "")]
	protected XmlFieldElement OkvedField;

	[Element("activity", "")]
	protected XmlFieldElement ActivityField;

	[Element("address", "")]
	protected XmlFieldElement AddressField;

	[Element("unit", "")]
	protected XmlFieldElement UnitField;

	[Element("unitcode", "")]
	protected XmlFieldElement UnitCodeField;

	public ReportHeaderForm()
		: base(StringTable.ReportHeaderKey(), ToggleState.Off, StringTable.ReportHeaderTitle())
	{
		SetName(StringTable.ReportHeaderKey());
	}

	protected override void ApplyValue(object o)
	{
		// A null argument leaves every field untouched and adds no rows.
		if (o == null)
		{
			return;
		}
		PeriodReport h0 = (PeriodReport)o;
		StartDateField.SetText(h0.StartDateText);
		FinishDateField.SetText(h0.EndDateText);
		DeptorNameField.SetText(h0.Debtor.Name);
		UnitField.SetText(h0.Code);
		UnitCodeField.SetText(h0.Title);
		// Each optional column is checked through its typed-row Is...Null method before it is
		// read, so absent values are simply not written.
		if (!h0.Debtor.IsOkpoNull())
		{
			OkpoField.SetText(h0.Debtor.Okpo);
		}
		if (!h0.Debtor.IsInnNull())
		{
			InnField.SetText(h0.Debtor.Inn);
		}
		if (!h0.Debtor.IsOkvedNull())
		{
			OkvedField.SetText(h0.Debtor.Okved);
		}
		if (!h0.Debtor.IsActivityNull())
		{
			ActivityField.SetText(h0.Debtor.Activity);
		}
		AddressField.SetText(TextUtils.JoinParts(h0.Debtor.AddressIndex, h0.Debtor.AddressRegion, h0.Debtor.AddressCity, h0.Debtor.AddressStreet, TextUtils.JoinMode.Standard));
		// Each row becomes its own child element, merged after the header fields in the order that
		// Rows yields them.
		foreach (ReportRow expense in h0.Rows)
		{
			Merge(new ReportItemRow(expense));
		}
	}
}
