/*
 * Wraps a chart settings object. Read-write properties such as LastModified, Width, Height, Left,
 * Top and Caption pair a getter with a setter. Layout, Container, Style and Style2 each return one
 * lazily created sub-wrapper that is re-attached to the current property value on every call. The
 * remaining methods invoke COM members by name: Copy, Anchor and Parent build a new wrapper per
 * call, and record, style and content arguments are unwrapped through ISessionInfo.Data().
 */
using System;
using App.Csv;
using App.Import2;
using App.Resources;
using Contracts;

namespace App.Processing;

internal class WorkbookWrapper : ComWrapperBase, IChartSettings
{
    private DocumentWrapper layoutWrapper;

    private ObjectHandle containerHandle;

    private ChartWrapper styleWrapper;

    private ChartWrapper style2Wrapper;

    public WorkbookWrapper(object parent)
	: base(parent)
    {

    }

    public DateTime LastModified()
    {
	return (DateTime) GetProperty(StringTable.GetString23343());
    }

    public void LastModified(DateTime value)
    {
	// Setters call base.SetProperty because this class hides it with a public SetProperty that
	// invokes a member instead. An unqualified call here would bind to that version and would not
	// set the property.
	base.SetProperty(StringTable.GetString23343(), value);
    }

    public double Width()
    {
	return (double) GetProperty(StringTable.GetString23344());
    }

    public void Width(double value)
    {
	base.SetProperty(StringTable.GetString23344(), value);
    }

    public IRecord Layout()
    {
	// The wrapper is created once and kept in a field, so repeated Layout calls re-attach the same
	// child instead of adding a new one to Children.
	if (layoutWrapper == null)
	{
	    layoutWrapper = new DocumentWrapper(this);
	}
	return (IRecord) layoutWrapper.Attach(GetProperty(StringTable.GetString4640()));
    }

    public double Height()
    {
	return (double) GetProperty(StringTable.GetString23345());
    }

    public void Height(double value)
    {
	base.SetProperty(StringTable.GetString23345(), value);
    }

    public ITextSettings Container()
    {
	if (containerHandle == null)
	{
	    containerHandle = new ObjectHandle(this);
	}
	return (ITextSettings) ((ComWrapperBase) containerHandle).Attach(GetProperty(StringTable.GetString23328()));
    }

    public double Left()
    {
	return (double) GetProperty(StringTable.GetString23346());
    }

    public void Left(double value)
    {
	base.SetProperty(StringTable.GetString23346(), value);
    }

    public double Top()
    {
	return (double) GetProperty(StringTable.GetString13522());
    }

    public void Top(double value)
    {
	base.SetProperty(StringTable.GetString13522(), value);
    }

    public ITableSource Style()
    {
	if (styleWrapper == null)
	{
	    styleWrapper = new ChartWrapper(this);
	}
	// Style and Style2 keep separate ChartWrapper instances, each bound to its own property.
	return (ITableSource) styleWrapper.Attach(GetProperty(StringTable.GetString23347()));
    }

    public ITableSource Style2()
    {
	if (style2Wrapper == null)
	{
	    style2Wrapper = new ChartWrapper(this);
	}
	return (ITableSource) style2Wrapper.Attach(GetProperty(StringTable.GetString23348()));
    }

    public string Caption()
    {
	// ToString turns any property value into text, whereas the other getters here cast to string
	// directly.
	return GetProperty(StringTable.GetString9374()).ToString();
    }

    public void Caption(string value)
    {
	base.SetProperty(StringTable.GetString9374(), value);
    }

    public bool IsBetween(DateTime from, DateTime to)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23349(), from, to));
    }

    public bool Evaluate(params object[] args)
    {
	// args goes through as the whole argument list, so a call with no arguments sends none.
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23350(), args));
    }

    public void Apply(ICellStyle style, IContentInfo content)
    {
	// Both arguments must implement ISessionInfo. Their underlying objects are passed in order,
	// style first and then content.
	Invoke(StringTable.GetString23314(), ((ISessionInfo) style).Data(), ((ISessionInfo) content).Data());
    }

    public void Apply2(ICellStyle style, IContentInfo content)
    {
	Invoke(StringTable.GetString23351(), ((ISessionInfo) style).Data(), ((ISessionInfo) content).Data());
    }

    public bool Compute(params object[] args)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23352(), args));
    }

    public bool IsEmpty2()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23353()));
    }

    public bool Contains(IRecord record)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23354(), ((ISessionInfo) record).Data()));
    }

    public bool IsVisible()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23355()));
    }

    public bool IsLocked()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23356()));
    }

    public bool IsFrozen()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23357()));
    }

    public int Index()
    {
	// The result is unboxed as double and truncated toward zero, so 4.9 becomes 4 and -1.5 becomes
	// -1.
	return (int) (double) Invoke(StringTable.GetString23358());
    }

    public bool Calculate(params object[] args)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23359(), args));
    }

    public IChartSettings Copy(params object[] args)
    {
	// Shares its member with Calculate, but here the result is wrapped in a new WorkbookWrapper
	// that becomes a child of this one.
	return (IChartSettings) ((ComWrapperBase) new WorkbookWrapper(this)).Attach(Invoke(StringTable.GetString23359(), args));
    }

    public int Depth()
    {
	return (int) Invoke(StringTable.GetString23360());
    }

    public IComHelper Parent()
    {
	return (IComHelper) new HelperWrapper(this).Attach(Invoke(StringTable.GetString23292()));
    }

    public int Rank()
    {
	// The direct (int) unbox requires a boxed Int32. IsDirty calls the same member and reads the
	// result as a flag.
	return (int) Invoke(StringTable.GetString23361());
    }

    public bool IsDirty()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23361()));
    }

    public int Size()
    {
	return (int) Invoke(StringTable.GetString23362());
    }

    public string Describe(int index)
    {
	return (string) Invoke(StringTable.GetString23363(), index);
    }

    public string Summary()
    {
	return (string) Invoke(StringTable.GetString23325());
    }

    public void Refresh(params object[] args)
    {
	Invoke(StringTable.GetString23310(), args);
    }

    public void Reset()
    {
	Invoke(StringTable.GetString5777());
    }

    public void Clear()
    {
	Invoke(StringTable.GetString5777());
    }

    public void Close()
    {
	Invoke(StringTable.GetString23311());
    }

    /// <summary>
    /// size is passed to the call.
    /// </summary>
    public void Resize(int size)
    {
	Invoke(StringTable.GetString19968(), size);
    }

    public bool IsReady()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23296()));
    }

    public void Open()
    {
	Invoke(StringTable.GetString23312());
    }

    public string Name()
    {
	return (string) Invoke(StringTable.GetString23364());
    }

    public void Resize(params object[] args)
    {
	Invoke(StringTable.GetString23365(), args);
    }

    public IRecord Anchor()
    {
	// Each call adds a new DocumentWrapper child, unlike Layout, which reuses its cached one.
	return (IRecord) new DocumentWrapper(this).Attach(Invoke(StringTable.GetString23366()));
    }

    public bool HasItem(int index)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23367(), index));
    }

    public void Flush()
    {
	Invoke(StringTable.GetString23368());
    }

    public void Sort()
    {
	Invoke(StringTable.GetString23369());
    }

    public bool IsSorted()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23370()));
    }

    public void Rebuild()
    {
	Invoke(StringTable.GetString23371());
    }

    public object Lookup(string name)
    {
	// Reads a named value through the same member as DocumentWrapper.Get and
	// ObjectWrapper.GetField.
	return Invoke(StringTable.GetString23336(), name);
    }

    /// <summary>
    /// Hides the protected base SetProperty with a public method. It invokes a member with the name
    /// and value as arguments rather than setting a COM property.
    /// </summary>
    public new void SetProperty(string name, object value)
    {
	Invoke(StringTable.GetString23337(), name, value);
    }
}
