/*
 * Pairs a display label with a ValueSpec; ToString returns the label, so a list shows the label
 * while the spec stays reachable through Value.
 */
using System.Runtime.InteropServices;
using App.Adapters;

namespace Dialogs2;

[ComVisible(true)]
public class LabeledValue
{
	private ValueSpec value;

	private readonly string label;

	public ValueSpec Value()
	{
		return value;
	}

	public void SetValue(ValueSpec spec)
	{
		value = spec;
	}

	public LabeledValue(string text, ValueSpec spec)
	{
		label = text;
		this.SetValue(spec);
	}

	public override string ToString()
	{
		return label;
	}
}
