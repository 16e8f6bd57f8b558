/*
 * Splits a PageSource into pages. ApplyValue merges one PageHeader per row, packs the headers into
 * PageRange pages by line count, then writes the deal number and an add-empty-page flag.
 */
using Addresses;
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Reporting2;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Forms;


[ComVisible(true)]
public class PageSplitter : ContainerElement
{
	internal const int CharsPerPage = 40;

	internal const int RowsPerPage = 30;

	[Element("deal_number", "")]
	protected XmlFieldElement DealNumberField;

	[Element("add_empty_page", "")]
	protected XmlFieldElement AddEmptyPageField;

	public PageSplitter()
		: base(StringTable.PageSplitterKey(), ToggleState.Off, StringTable.PageSplitterTitle())
	{
		SetName(StringTable.PageSplitterKey());
	}

	protected override void ApplyValue(object o)
	{
		PageSource g0 = (PageSource)o;
		int ins_idx = 1;
		List<int> list = new();
		foreach (InternalDataSet.FlagRow current in g0.PageSources)
		{
			PageHeader z0 = new PageHeader(ins_idx, current);
			list.Add(z0.Elements());
			Merge(z0);
			ins_idx = checked(ins_idx + 1);
		}
		int i3 = 1;
		int i4 = 0;
		int i5 = 0;
		int i6 = 0;
		int i7 = 0;
		foreach (int current2 in list)
		{
			i6 = checked(i6 + 1);
			i7 = checked(i7 + 1);
			i5 = checked(i5 + current2);
			// A page closes once its line total reaches 30 on the first page or 40 on later pages;
			// for example, counts 10, 12 and 9 close page 1 at 31 lines, covering headers 1 to 3.
			if ((i4 == 0 && i5 >= 30) || i5 >= 40)
			{
				i4 = checked(i4 + 1);
				Merge(new PageRange(i4, i3, checked(i3 + i7 - 1)));
				i3 = checked(i6 + 1);
				i7 = 0;
				i5 = 0;
			}
		}
		if (i7 > 0)
		{
			i4 = checked(i4 + 1);
			// Gives the unused lines of the last open page. The value is always positive because a
			// full page would already have closed in the loop; for example, 25 lines on page 2
			// gives 15.
			int empty_rows = Conversions.ToInteger(Operators.SubtractObject(Interaction.IIf(i4 == 1, 30, 40), i5));
			Merge(new PageRange(i4, i3, checked(i3 + i7 - 1), empty_rows));
		}
		DealNumberField.SetValue((object)g0.DealNumber);
		bool value = false;
		if (i4 > 0)
		{
			// The flag is true when there is exactly one page, or when the last page closed inside
			// the loop and left i5 at 0; with no rows the flag stays 0.
			value = i4 == 1 || i5 == 0;
		}
		AddEmptyPageField.SetValue(RuntimeHelpers.GetObjectValue(Interaction.IIf(value, 1, 0)));
	}
}
