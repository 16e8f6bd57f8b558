/*
 * Describes one report column. The constructor stores the width worked out by the caller, and
 * ApplyValue adds the title and alignment when it receives a GridSnapshot.
 */
using App.Adapters;
using App.Appointments;
using App.Core2;
using App.Elements;
using App.Resources;
using Xceed.Grid;

namespace App.Forms;

internal class ColumnSection : ContainerElement
{
	protected Column _column;

	[Element("width", "40")]
	internal XmlFieldElement WidthCell;

	[Element("align", "left")]
	internal XmlFieldElement AlignCell;

	[Element("title", "[ЗАГОЛОВОК]")]
	internal XmlFieldElement TitleCell;

	public ColumnSection(Column aa, double ab)
		: base(StringTable.ColumnTag(), ToggleState.Off, StringTable.ColumnTitle())
	{
		_column = aa;
		// The width is written at construction, so it appears whatever argument ApplyValue later
		// gets.
		WidthCell.SetValue(ab.ToString());
	}

	protected override void ApplyValue(object aa)
	{
		if (aa is GridSnapshot)
		{
			TitleCell.SetValue(_column.Title);
			// Only left, right and center are mapped to text; any other alignment keeps the
			// field's default.
			switch (_column.HorizontalAlignment)
			{
			case Xceed.Grid.HorizontalAlignment.Left:
				AlignCell.SetValue(StringTable.AlignText1());
				break;
			case Xceed.Grid.HorizontalAlignment.Right:
				AlignCell.SetValue(StringTable.AlignText2());
				break;
			case Xceed.Grid.HorizontalAlignment.Center:
				AlignCell.SetValue(StringTable.AlignText3());
				break;
			}
		}
	}
}
