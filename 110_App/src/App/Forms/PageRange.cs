/*
 * Holds one page's entry range for the page listing. PageSplitter passes the page number, the
 * first and last header index and the count of unused rows, and ApplyValue writes these four
 * integers to output fields.
 */
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using System.Runtime.InteropServices;

namespace App.Forms;


[ComVisible(true)]
public class PageRange : ContainerElement
{
	private int number;

	private int startIndex;

	private int endIndex;

	private int emptyRows;

	[Element("number", "")]
	protected XmlFieldElement NumberField;

	[Element("start_index", "")]
	protected XmlFieldElement StartIndexField;

	[Element("end_index", "")]
	protected XmlFieldElement EndIndexField;

	[Element("empty_rows", "")]
	protected XmlFieldElement EmptyRowsField;

	/// <summary>
	/// empty_rows defaults to 0, and PageSplitter supplies it only for the last page still open
	/// after its loop.
	/// </summary>
	public PageRange(int no, int start_idx, int fin_idx, int empty_rows = 0)
		: base(StringTable.PageRangeKey(), ToggleState.Off)
	{
		number = no;
		startIndex = start_idx;
		endIndex = fin_idx;
		emptyRows = empty_rows;
	}

	protected override void ApplyValue(object o)
	{
		NumberField.SetValue((object)number);
		StartIndexField.SetValue((object)startIndex);
		EndIndexField.SetValue((object)endIndex);
		EmptyRowsField.SetValue((object)emptyRows);
	}
}
