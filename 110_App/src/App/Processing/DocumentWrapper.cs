/*
 * Wraps a record object. Key and Stamp are read-write COM properties, Owner returns a cached
 * workbook wrapper, and the rest call members by name, with Get and Set reading and writing named
 * values. Records passed in as arguments are unwrapped through ISessionInfo.Data() before the
 * call.
 */
using System;
using System.Runtime.InteropServices;
using App.Csv;
using App.Import2;
using App.Resources;
using Contracts;

namespace App.Processing;

[ComVisible(true)]
public class DocumentWrapper : ComWrapperBase, IRecord
{
    private WorkbookWrapper ownerWrapper;

    public DocumentWrapper(object parent)
	: base(parent)
    {

    }

    public string Key()
    {
	return (string) GetProperty(StringTable.GetString23329());
    }

    public void Key(string value)
    {
	SetProperty(StringTable.GetString23329(), value);
    }

    public DateTime Stamp()
    {
	return (DateTime) GetProperty(StringTable.GetString23330());
    }

    public void Stamp(DateTime value)
    {
	SetProperty(StringTable.GetString23330(), value);
    }

    public IChartSettings Owner()
    {
	// One WorkbookWrapper is created lazily and kept. Each call re-attaches it to the current
	// owner property, so repeated calls add no further children.
	if (ownerWrapper == null)
	{
	    ownerWrapper = new WorkbookWrapper(this);
	}
	return (IChartSettings) ((ComWrapperBase) ownerWrapper).Attach(GetProperty(StringTable.GetString23331()));
    }

    public string Label()
    {
	return (string) Invoke(StringTable.GetString23290());
    }

    public string Code()
    {
	return (string) Invoke(StringTable.GetString23291());
    }

    public bool IsActive()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23332()));
    }

    public IRecord Clone()
    {
	// Each clone gets its own DocumentWrapper, registered as a child of this one.
	return (IRecord) new DocumentWrapper(this).Attach(Invoke(StringTable.GetString23333()));
    }

    public double Weight(string name)
    {
	return (double) Invoke(StringTable.GetString23334(), name);
    }

    public bool Equals(IRecord other)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23335(), ((ISessionInfo) other).Data()));
    }

    /// <summary>
    /// Uses the same member as Equals, but passes a name and a date instead of a record.
    /// </summary>
    public bool Set(string name, DateTime value)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23335(), name, value));
    }

    public object Get(string name)
    {
	return Invoke(StringTable.GetString23336(), name);
    }

    public void Set(string name, object value)
    {
	Invoke(StringTable.GetString23337(), name, value);
    }

    public bool IsNew()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23338()));
    }

    public bool IsDeleted()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23339()));
    }
}
