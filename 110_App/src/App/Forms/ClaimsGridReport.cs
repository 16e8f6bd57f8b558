/*
 * Exports the current Xceed grid view as a report. It writes the page orientation, one column
 * element per visible column with a width scaled to the page, and then the rows. A grouped grid is
 * walked recursively, giving a header row for each group followed by its rows; an ungrouped grid
 * gives its sorted rows directly. Top-level groups and ungrouped rows whose status text equals the
 * unreviewed group title are skipped.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using App.Adapters;
using App.Appointments;
using App.Core2;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.Grid;

namespace App.Forms;

[ComVisible(true)]
public class ClaimsGridReport : ContainerElement
{
	/// <summary>
	/// The total page width, split among the visible columns in proportion to their grid widths.
	/// </summary>
	private const double PageWidth = 738.0;

	[Element("orientation", "landscape")]
	protected XmlFieldElement Orientation;

	public ClaimsGridReport()
		: base(StringTable.GridReportTag(), ToggleState.Off, StringTable.GridReportTitle())
	{
	}

	protected override void ApplyValue(object aa)
	{
		// A null or non-GridSnapshot argument adds no columns or rows.
		if (aa != null)
		{
			if (!(aa is GridSnapshot))
			{
				return;
			}
			GridSnapshot snapshot = aa as GridSnapshot;
			Orientation.SetValue(snapshot.IsLandscape ? StringTable.LandscapeText() : StringTable.PortraitText());
			AddColumns(snapshot.VisibleColumns);
			if (snapshot.Grid.Groups.Count > 0)
			{
				IEnumerator enumerator = snapshot.Grid.Groups.GetEnumerator();
				try
				{
					while (enumerator.MoveNext())
					{
						Group group = (Group)enumerator.Current;
						if (Operators.CompareString(group.Title, StringTable.UnreviewedGroupTitle(), TextCompare: false) != 0)
						{
							AddGroup(group);
						}
					}
				}
				finally
				{
					if (enumerator is IDisposable)
					{
						(enumerator as IDisposable).Dispose();
					}
				}
			}
			else
			{
				// The grid's data source must be a CreditorTable or this cast throws. Each grid
				// row's Index then picks the typed row whose status is checked.
				CreditorRegistryDataSet.CreditorTable table = (CreditorRegistryDataSet.CreditorTable)snapshot.Grid.DataSource;
				foreach (DataRow sortedDataRow in snapshot.Grid.GetSortedDataRows(false))
				{
					if (Operators.CompareString(table[sortedDataRow.Index].StatusText, StringTable.UnreviewedGroupTitle(), TextCompare: false) != 0)
					{
						Merge(new DataRowSection(sortedDataRow));
					}
				}
			}
		}
	}

	/// <summary>
	/// The first pass adds up all column widths, and the second gives each column its share of
	/// PageWidth. For widths 100 and 300 the shares are 184.5 and 553.5, which Math.Round's default
	/// banker's rounding turns into 184 and 554. If every width is zero, each share comes out as
	/// NaN.
	/// </summary>
	private void AddColumns(SortedList aa)
	{
		int num = 0;
		for (int i = 0; i < aa.Count; i++)
		{
			num = checked(num + ((Column)aa.GetByIndex(i)).Width);
		}
		for (int j = 0; j < aa.Count; j++)
		{
			Column column = (Column)aa.GetByIndex(j);
			Merge(new ColumnSection(column, Math.Round(PageWidth * (double)column.Width / (double)num)));
		}
	}

	private void AddGroup(Group group)
	{
		// Each level adds eight non-breaking spaces of indent, so a level-2 header starts with 16
		// and level 0 has none.
		string text = ((group.Level > 0) ? new string('\u00A0', checked(8 * group.Level)) : StringTable.EmptyText());
		// The title comes from the group's first header row, which must be a GroupManagerRow.
		text += ((GroupManagerRow)group.HeaderRows[0]).Title;
		Merge(new DataRowSection(text));
		// A group with subgroups outputs only those subgroups, so data rows come only from the
		// innermost groups, each after its header.
		if (group.Groups.Count > 0)
		{
			IEnumerator enumerator = group.Groups.GetEnumerator();
			try
			{
				while (enumerator.MoveNext())
				{
					Group group2 = (Group)enumerator.Current;
					AddGroup(group2);
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
			return;
		}
		foreach (DataRow sortedDataRow in group.GetSortedDataRows(false))
		{
			Merge(new DataRowSection(sortedDataRow));
		}
	}
}
