/*
 * Holds one column's settings under a fixed key: its candidate list sources, current source,
 * hidden, visible, searchable and required flags, and a record mode that defaults to Clean.
 */
using System.Runtime.InteropServices;

namespace Dialogs2;

[ComVisible(true)]
public class ColumnSpec
{
	public readonly string Key;

	public readonly ListSource[] SourceList;

	public bool IsHidden;

	public ListSource Source;

	public bool IsSearchable;

	public bool IsRequired;

	public RecordState Mode;

	public bool IsVisible;

	public static bool KeepSourceFlags;

	private ColumnSpec(string key)
	{
		IsSearchable = false;
		IsVisible = true;
		Key = key;
	}

	public ColumnSpec(string key, ListSource[] sources, RecordState mode = RecordState.Clean)
		: this(key)
	{
		SourceList = sources;
		// Unless KeepSourceFlags is set, every supplied source is collapsed.
		if (!KeepSourceFlags)
		{
			ListSource[] array = SourceList;
			foreach (ListSource source in array)
			{
				source.Options.IsExpanded = false;
			}
		}
		Mode = mode;
	}
}
