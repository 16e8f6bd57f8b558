/*
 * Named ObjectWrapper that reads cells through its own member by overriding the virtual GetCell.
 */
using System;
using System.Runtime.InteropServices;
using App.Processing;
using App.Resources;

namespace App.Commit;

[ComVisible(true)]
public class NamedWrapper : ObjectWrapper
{
    public NamedWrapper(string name, object parent)
	: base(parent)
    {
	ObjectName = name;
    }

    public int GetIndex()
    {
	// Convert.ToInt32 accepts any numeric result and rounds to the nearest even value, so 2.5
	// becomes 2 and 3.5 becomes 4.
	return Convert.ToInt32(Invoke(StringTable.GetString7557()));
    }

    public override object GetCell(int index)
    {
	return Invoke(StringTable.GetString24178(), index);
    }
}
