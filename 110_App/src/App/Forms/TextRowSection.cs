/*
 * Wraps a single string in a data element: the constructor stores the text, and ApplyValue writes
 * it to the data field without using its argument.
 */
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;

namespace App.Forms;

internal class TextRowSection : ContainerElement
{
	protected string _text;

	[Element("data", "")]
	internal XmlFieldElement DataCell;

	public TextRowSection(string aa)
		: base(StringTable.DataTag(), ToggleState.Off, StringTable.EmptyText())
	{
		_text = aa;
	}

	protected override void ApplyValue(object aa)
	{
		DataCell.SetValue(_text);
	}
}
