/*
 * Outputs one grid row for the report, either as a data row or as a group header. The header
 * constructor only sets the grouped flag and the title text. The data-row constructor stores the
 * row, and ApplyValue then turns each visible column's cell into a text value and a type name and
 * merges one TypeRowSection per column.
 */
using System;
using App.Adapters;
using App.Appointments;
using App.Core2;
using App.Elements;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;

namespace App.Forms;

internal class DataRowSection : ContainerElement
{
	public const string ClaimStatementColumn = "is_claim_statement";

	protected DataRow _row;

	[Element("is_grouped", "0")]
	internal XmlFieldElement IsGroupedCell;

	[Element("group_header", "[ЗАГОЛОВОК]")]
	internal XmlFieldElement GroupHeaderCell;

	public DataRowSection(DataRow aa)
		: base(StringTable.DataRowTag(), ToggleState.Off, StringTable.DataRowTitle())
	{
		_row = aa;
	}

	public DataRowSection(string aa)
		: base(StringTable.DataRowTag(), ToggleState.Off, StringTable.DataRowTitle())
	{
		IsGroupedCell.SetValue(StringTable.GroupedFlag());
		GroupHeaderCell.SetValue(aa);
	}

	protected override void ApplyValue(object aa)
	{
		// Group headers have no _row, so they produce no cells.
		if (!(aa is GridSnapshot) || _row == null)
		{
			return;
		}
		GridSnapshot snapshot = aa as GridSnapshot;
		for (int i = 0; i < snapshot.VisibleColumns.Count; i++)
		{
			Column column = (Column)snapshot.VisibleColumns.GetByIndex(i);
			// The cell is found by the column's own Index, not by its position in the visible
			// column list.
			Cell cell = _row.Cells[column.Index];
			string text = string.Empty;
			// A null cell value gives empty text with the general type.
			string text2 = StringTable.GeneralType();
			if (cell.Value != null)
			{
				string specifier = column.FormatSpecifier;
				// The type depends only on the column's format specifier: two keys mean a date,
				// two others mean a number, and any other specifier stays general, whatever the
				// value's runtime type.
				if (Operators.CompareString(specifier, StringTable.FormatKey1(), TextCompare: false) == 0 || Operators.CompareString(specifier, StringTable.FormatKey2(), TextCompare: false) == 0)
				{
					text2 = StringTable.DateType();
				}
				else if (Operators.CompareString(specifier, StringTable.FormatKey3(), TextCompare: false) == 0 || Operators.CompareString(specifier, StringTable.CachedString943(), TextCompare: false) == 0)
				{
					text2 = StringTable.NumberType();
				}
				if (cell.Value is DateTime)
				{
					DateTime date = Conversions.ToDate(cell.Value);
					// DateTime.MinValue counts as no date and is written as the empty text.
					if (DateTime.Compare(date, DateTime.MinValue) > 0)
					{
						text = string.Format(StringTable.DateDisplayFormat(), date);
					}
					else
					{
						text = StringTable.EmptyText();
					}
				}
				else if (cell.Value is bool)
				{
					text = ((!Conversions.ToBoolean(cell.Value)) ? StringTable.NoText() : StringTable.YesText());
				}
				else if (cell.Value is DBNull)
				{
					text = StringTable.EmptyText();
				}
				else
				{
					text = cell.Value.ToString();
				}
			}
			Merge(new TypeRowSection(text2, text));
		}
	}
}
