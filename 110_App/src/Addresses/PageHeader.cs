/*
 * Builds one header entry for a page listing from a data row. The constructor composes a
 * date-and-number string and a document-type string, and Elements estimates how many printed lines
 * the entry needs. ApplyValue writes the position and both strings to the output fields, and
 * PageSplitter creates one entry per source row and packs the entries onto pages by their Elements
 * count.
 */
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;
using CreditorRegistry;
using System;
using System.Runtime.InteropServices;

namespace Addresses;


[ComVisible(true)]
public class PageHeader : ContainerElement
{
	private const int DateCharsPerLine = 25;

	private const int TypeCharsPerLine = 40;

	private int Position;

	private InternalDataSet.FlagRow Record;

	private string DocType;

	private string DateNumber;

	[Element("index", "")]
	protected XmlFieldElement IndexField;

	[Element("date_number", "")]
	protected XmlFieldElement DateNumberField;

	[Element("doc_type", "")]
	protected XmlFieldElement DocTypeField;

	/// <summary>
	/// The line count is the larger of the two wrapped strings, and each string counts as at least
	/// 1 line.
	/// </summary>
	internal int Elements()
	{
		return Math.Max(Nodes(), CreateAttributedChildren());
	}

	internal int Nodes()
	{
		unchecked
		{
			// Integer division plus one, so lengths 0 to 24 give 1 and a length of 60 gives 3; the
			// 25 here matches DateCharsPerLine.
			return DateNumber.Length / 25 + 1;
		}
	}

	internal int CreateAttributedChildren()
	{
		unchecked
		{
			return DocType.Length / 40 + 1;
		}
	}

	public PageHeader(int no, InternalDataSet.FlagRow doc)
		: base(StringTable.PageHeaderKey(), ToggleState.Off)
	{
		DocType = string.Empty;
		DateNumber = string.Empty;
		Position = no;
		Record = doc;
		DateNumber = Record.CreatedDate.ToString(StringTable.DateFormat());
		if (!Record.IsField11Null())
		{
			string text = DateNumber;
			DateNumber = text + StringTable.DateNumberSeparator() + Record.Remarks;
		}
		if (!Record.IsField10Null())
		{
			DocType = Record.Label;
		}
		if (!Record.IsField06Null())
		{
			// LocalText487 goes in only when DocType already has text, so a Description on its own
			// gets no leading separator.
			if (!string.IsNullOrEmpty(DocType))
			{
				string text = DocType;
				DocType = text + StringTable.LocalText487();
			}
			string text2 = DocType;
			DocType = text2 + Record.Description;
		}
	}

	protected override void ApplyValue(object o)
	{
		IndexField.SetValue((object)Position);
		DateNumberField.SetValue((object)DateNumber);
		DocTypeField.SetValue((object)DocType);
	}
}
