/*
 * Late-bound wrapper for a worksheet host. Property pairs read and write a COM property through
 * GetProperty and SetProperty, and the other methods call COM members by name. Flags are read
 * through ComBoolConverter, and bool arguments are sent through ToComBool. Methods that return
 * another host, helper or record set wrap the result in a new wrapper constructed with this proxy
 * as parent.
 */
using System;
using App.Csv;
using App.Import2;
using App.Resources;
using Contracts;

namespace App.Processing;

internal class ComProxy : ComWrapperBase, IWorksheetHost
{
    public ComProxy(object parent)
	: base(parent)
    {

    }
    public string GetName()
    {
	return (string) GetProperty(StringTable.GetString23279());
    }
    /// <summary>
    /// Each setter shares its property name with the getter just above it; for example, GetCode
    /// reads and IsVisible writes the same entry.
    /// </summary>
    public void Name(string value)
    {
	SetProperty(StringTable.GetString23279(), value);
    }
    public string GetDisplayName()
    {
	return (string) GetProperty(StringTable.GetString9374());
    }
    public void Code(string value)
    {
	SetProperty(StringTable.GetString9374(), value);
    }
    public bool GetCode()
    {
	return ComBoolConverter.IsComTrue(GetProperty(StringTable.GetString23280()));
    }
    public void IsVisible(bool value)
    {
	SetProperty(StringTable.GetString23280(), ComBoolConverter.ToComBool(value));
    }
    public bool GetHint()
    {
	return ComBoolConverter.IsComTrue(GetProperty(StringTable.GetString23281()));
    }
    public void IsProtected(bool value)
    {
	SetProperty(StringTable.GetString23281(), ComBoolConverter.ToComBool(value));
    }
    public bool GetPrefix()
    {
	return ComBoolConverter.IsComTrue(GetProperty(StringTable.GetString23282()));
    }
    public void IsCalculated(bool value)
    {
	SetProperty(StringTable.GetString23282(), ComBoolConverter.ToComBool(value));
    }
    public bool GetItems()
    {
	return ComBoolConverter.IsComTrue(GetProperty(StringTable.GetString23283()));
    }
    public void IsLocked(bool value)
    {
	SetProperty(StringTable.GetString23283(), ComBoolConverter.ToComBool(value));
    }
    /// <summary>
    /// Calls from here on go through base.Invoke because this class declares its own Invoke(params
    /// object[]). An unqualified Invoke(name, ...) would bind to that overload and send the name as
    /// a plain argument.
    /// </summary>
    public bool Sheet()
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23284()));
    }
    public bool Sheet(bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23285(), ComBoolConverter.ToComBool(value)));
    }
    /// <summary>
    /// Args is handed over as the params array itself, not wrapped in another array, so each
    /// element becomes one COM argument.
    /// </summary>
    public bool Invoke(params object[] Args)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23286(), Args));
    }
    public bool SetText(string text)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23287(), text));
    }
    public bool SetObject(IWorksheetHost host)
    {
	// The host must implement ISessionInfo. Its Data() supplies the underlying COM object, so the
	// member receives that object rather than the wrapper.
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23288(), ((ISessionInfo) host).Data()));
    }
    public bool GetChildren()
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23289()));
    }
    public string IsEmpty()
    {
	return (string) base.Invoke(StringTable.GetString23290());
    }
    public string ToXml()
    {
	return (string) base.Invoke(StringTable.GetString23291());
    }
    public IComHelper GetItem()
    {
	return (IComHelper) new HelperWrapper(this).Attach(base.Invoke(StringTable.GetString23292()));
    }
    public bool IsLocked()
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23293()));
    }
    public int Count()
    {
	// The direct (int) unbox needs a boxed Int32, and a result boxed as another numeric type
	// throws InvalidCastException. Handle, by contrast, goes through Convert.ToInt32.
	return (int) base.Invoke(StringTable.GetString23294());
    }
    public IWorksheetHost Parent()
    {
	// A new proxy is made on each call and stays in Children until this wrapper is released, so
	// repeated calls grow that list.
	return (IWorksheetHost) ((ComWrapperBase) new ComProxy(this)).Attach(base.Invoke(StringTable.GetString23295()));
    }
    public bool IsVisibleRow()
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23296()));
    }
    /// <summary>
    /// Shares its member name with IsVisibleRow; passing the flag here makes the result come back
    /// as an int.
    /// </summary>
    public int Selected(bool value)
    {
	return (int) base.Invoke(StringTable.GetString23296(), ComBoolConverter.ToComBool(value));
    }
    public bool Compare(IWorksheetHost other)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23297(), ((ISessionInfo) other).Data()));
    }
    public int Handle()
    {
	return Convert.ToInt32(base.Invoke(StringTable.GetString23298()));
    }
    public ICellStyle Execute(params object[] Args)
    {
	// Args passes straight through as the argument list, and the result is wrapped in a new
	// RecordSet that is given this proxy as parent.
	return (ICellStyle) new RecordSet(this).Attach(base.Invoke(StringTable.GetString23299(), Args));
    }
    public bool SetFlag(int index, bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23300(), index, ComBoolConverter.ToComBool(value)));
    }
    public bool SetMode(int index, bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23301(), index, ComBoolConverter.ToComBool(value)));
    }
    public bool SetOption(int index, bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23302(), index, ComBoolConverter.ToComBool(value)));
    }
    public bool SetState(int index, bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23303(), index, ComBoolConverter.ToComBool(value)));
    }
    public DateTime SetDate(DateTime date)
    {
	// The result must come back as a boxed DateTime, or the unbox throws.
	return (DateTime) base.Invoke(StringTable.GetString23304(), date);
    }
    public IComHelper Copy(IComHelper source)
    {
	return (IComHelper) new HelperWrapper(this).Attach(base.Invoke(StringTable.GetString23305(), ((ISessionInfo) source).Data()));
    }
    public IWorksheetHost GetChild(int index)
    {
	return (IWorksheetHost) ((ComWrapperBase) new ComProxy(this)).Attach(base.Invoke(StringTable.GetString23306(), index));
    }
    public IWorksheetHost GetChildWith(IWorksheetHost host, bool value)
    {
	return (IWorksheetHost) ((ComWrapperBase) new ComProxy(this)).Attach(base.Invoke(StringTable.GetString23307(), ((ISessionInfo) host).Data(), ComBoolConverter.ToComBool(value)));
    }
    public string Title()
    {
	return (string) base.Invoke(StringTable.GetString23308());
    }
    public bool SetEnabled(bool value)
    {
	return ComBoolConverter.IsComTrue(base.Invoke(StringTable.GetString23309(), ComBoolConverter.ToComBool(value)));
    }
    public void Refresh(bool value)
    {
	// The flag is sent through ToComBool, and any result of this call is discarded.
	base.Invoke(StringTable.GetString5777(), ComBoolConverter.ToComBool(value));
    }
    public void Apply(params object[] Args)
    {
	base.Invoke(StringTable.GetString23310(), Args);
    }
    public void Reset()
    {
	base.Invoke(StringTable.GetString23311());
    }
    public void SetRead(bool value)
    {
	base.Invoke(StringTable.GetString19968(), ComBoolConverter.ToComBool(value));
    }
    public void Close()
    {
	base.Invoke(StringTable.GetString23312());
    }
}
