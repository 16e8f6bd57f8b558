/*
 * Exposes a child COM object through late-bound calls: a value check, raw and text reads, lookup
 * of entries by name or by position, and a named sub-wrapper built on demand.
 */
using System.Runtime.InteropServices;
using App.Import2;
using App.Processing;
using App.Resources;
using Contracts;

namespace App.Commit;

[ComVisible(true)]
public class NamedChildWrapper : ObjectBase, IFieldValues
{
    public NamedChildWrapper(object parent)
	: base(parent)
    {

    }

    public NamedChildWrapper(string name, object parent)
	: base(parent)
    {
	ObjectName = name;
    }

    public bool HasValue()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23342()));
    }

    public object Raw()
    {
	return Invoke(StringTable.GetString23306());
    }

    public string Text()
    {
	return (string) Invoke(StringTable.GetString24179());
    }

    public object Get(string name)
    {
	return Invoke(StringTable.GetString23400(), name);
    }

    public object Get(int index)
    {
	return Invoke(StringTable.GetString23400(), index);
    }

    public NamedWrapper GetOrCreate()
    {
	string text = string.Format(StringTable.GetString4906(), StringTable.GetString24180(), StringTable.GetString24181());
	// A found child that is not a NamedWrapper counts as absent here. An existing wrapper is
	// returned as it is, without being re-attached to the current property value.
	NamedWrapper wrapper = FindChild(text) as NamedWrapper;
	if (wrapper == null)
	{
	    wrapper = new NamedWrapper(text, this);
	    wrapper.Attach(GetProperty(StringTable.GetString24181()));
	}
	return wrapper;
    }
}
