/*
 * Wraps a field set, reading named fields, cells and summary values through late-bound calls.
 * GetCell is virtual, so subclasses such as NamedWrapper can send cell reads to another member.
 */
using System.Runtime.InteropServices;
using App.Csv;
using App.Resources;
using Contracts;

namespace App.Processing;

[ComVisible(true)]
public class ObjectWrapper : ComWrapperBase, IFieldSet
{
    public ObjectWrapper(object parent)
	: base(parent)
    {

    }

    public object GetField(string name)
    {
	return Invoke(StringTable.GetString23336(), name);
    }

    public double Total()
    {
	// The (double) unbox needs a boxed Double. NamedWrapper.GetIndex calls the same member but
	// converts the result to an int instead.
	return (double) Invoke(StringTable.GetString7557());
    }

    public virtual object GetCell(int index)
    {
	return Invoke(StringTable.GetString23340(), index);
    }

    public string Title()
    {
	return (string) Invoke(StringTable.GetString23290());
    }

    public string Subtitle()
    {
	return (string) Invoke(StringTable.GetString23291());
    }

    public double Average()
    {
	return (double) Invoke(StringTable.GetString7800());
    }

    public string Footer()
    {
	return (string) Invoke(StringTable.GetString23341());
    }

    public double Maximum()
    {
	return (double) Invoke(StringTable.GetString23342());
    }
}
