/*
 * Renders one line of a period report. The constructor keeps the ReportRow and uses its Key as
 * both the element key and its name, and ApplyValue writes the caption, the line code and two
 * values into the output fields.
 */
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Reporting2;
using System.Runtime.InteropServices;

namespace App.Forms;


[ComVisible(true)]
public class ReportItemRow : ContainerElement
{
	private ReportRow Row;

	[Element("name", "")]
	protected XmlFieldElement NameField;

	[Element("code", "")]
	protected XmlFieldElement CodeField;

	[Element("vstart", "")]
	protected XmlFieldElement VstartField;

	[Element("vfin", "")]
	protected XmlFieldElement VfinField;

	public ReportItemRow(ReportRow expense)
		: base(expense.Key, ToggleState.Off, StringTable.ReportItemRowTitle())
	{
		SetName(expense.Key);
		// ApplyValue ignores its argument and reads only this stored row.
		Row = expense;
	}

	protected override void ApplyValue(object o)
	{
		NameField.SetText(Row.Caption);
		CodeField.SetText(Conversions.ToString(Row.LineCode));
		VstartField.SetText(Row.CurrentValue);
		VfinField.SetText(Row.PreviousValue);
	}
}
