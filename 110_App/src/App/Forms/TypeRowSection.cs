/*
 * Pairs a type name with a value: ApplyValue writes the type and nests the value in a
 * TextRowSection. DataRowSection produces one of these for each cell.
 */
using App.Adapters;
using App.Appointments;
using App.Elements;
using App.Resources;

namespace App.Forms;

internal class TypeRowSection : ContainerElement
{
	protected string _type;

	protected string Data;

	[Element("type", "General")]
	internal XmlFieldElement TypeCell;

	public TypeRowSection(string aa, string ab)
		: base(StringTable.TypeRowTag(), ToggleState.Off, StringTable.EmptyText())
	{
		_type = aa;
		Data = ab;
	}

	protected override void ApplyValue(object aa)
	{
		TypeCell.SetValue(_type);
		Merge(new TextRowSection(Data));
	}
}
