/*
 * Base for late-bound COM wrappers: each instance holds one COM object and its runtime type, and
 * reaches members by name through Type.InvokeMember. Wrappers form a tree, because a constructor
 * given a parent registers the new wrapper in that parent's Children. Attach must run before
 * Invoke, GetProperty or SetProperty, which throw otherwise. Release works depth first: it frees
 * the children, then the COM reference, then drops the link to the parent, and finally raises
 * Closed.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using App.Resources;
using Contracts;

namespace App.Csv;

[ComVisible(true)]
public class ComWrapperBase : ISessionInfo, IDisposable, IValueConverter2
{
    protected ComWrapperBase Parent2;

    protected Type ComType2;

    protected object ComObject2;

    private bool isDisposed;

    public event EventHandler Closed;

    public Type ComType()
    {
	return ComType2;
    }

    public object ComObject()
    {
	return ComObject2;
    }

    object ISessionInfo.Data()
    {
	return ComObject();
    }

    Type ISessionInfo.DataType()
    {
	return ComType();
    }

    protected string ObjectName = string.Empty;

    protected ArrayList Children = new ArrayList();

    protected log4net.ILog Log = log4net.LogManager.GetLogger(StringTable.GetString20280());

    public ComWrapperBase(object parent)
    {
	// A null parent leaves the wrapper as a root with no owner. A non-null parent must be a
	// ComWrapperBase, or the cast throws.
	if (parent == null)
	{
	    return;
	}
	Parent2 = (ComWrapperBase) parent;
	Parent2.AddChild(this);
    }

    public ComWrapperBase(string name, object parent)
	: this(parent)
    {
	ObjectName = name;
    }

    public string GetObjectName()
    {
	return ObjectName;
    }

    void IDisposable.Dispose()
    {
	Release(!isDisposed);
    }

    public virtual void Dispose()
    {
	// Both Dispose paths pass !isDisposed, so a second call releases nothing.
	Release(!isDisposed);
    }

    public void Release(bool release)
    {
	if (!release)
	{
	    return;
	}
	ReleaseChildren();
	if (ComObject2 != null && Marshal.IsComObject(ComObject2))
	{
	    Marshal.ReleaseComObject(ComObject2);
	    GC.Collect();
	    GC.SuppressFinalize(this);
	}
	if (Parent2 != null)
	{
	    Parent2.Children.Remove(this);
	}
	isDisposed = true;
	OnClosed();
    }

    public void ReleaseChildren()
    {
	// This loop iterates a copy because each child's Release removes that child from this list,
	// which would break enumeration of the live ArrayList.
	foreach (object item in new ArrayList(Children))
	{
	    ((ISessionInfo) item).Dispose();
	}
	Children.Clear();
    }

    public void RemoveChild(object child)
    {
	Children.Remove(child);
	(child as ComWrapperBase).Dispose();
    }

    public object Attach(object comObject)
    {
	ComObject2 = comObject;
	// comObject must not be null, since GetType is called on it. Attach returns this, so callers
	// can attach and cast in one expression.
	ComType2 = comObject.GetType();
	return this;
    }

    object IValueConverter2.Convert(object value)
    {
	return Attach(value);
    }

    public object Invoke(string name, params object[] args)
    {
	EnsureAttached();
	return ComType2.InvokeMember(name, BindingFlags.InvokeMethod, null, ComObject2, args);
    }

    public object GetProperty(string name)
    {
	EnsureAttached();
	return ComType2.InvokeMember(name, BindingFlags.GetProperty, null, ComObject2, new object[0]);
    }

    protected void SetProperty(string name, object value)
    {
	EnsureAttached();
	ComType2.InvokeMember(name, BindingFlags.SetProperty, null, ComObject2, new object[1] { value });
    }

    protected void CreateComObject()
    {
	try
	{
	    ComObject2 = Activator.CreateInstance(ComType2);
	}
	catch
	{
	    throw new ApplicationException(StringTable.GetString20281());
	}
    }

    private void EnsureAttached()
    {
	if (ComType2 == null || ComObject2 == null)
	{
	    // The error is logged before the throw, so it is recorded even when a caller catches the
	    // exception.
	    Log.Error(StringTable.GetString20282(), new NullReferenceException(StringTable.GetString20282()));
	    throw new NullReferenceException(StringTable.GetString20282());
	}
    }

    public void AddChild(object child)
    {
	if (!Children.Contains(child))
	{
	    Children.Add(child);
	}
    }

    protected virtual void OnClosed()
    {
	Log.Debug(StringTable.GetString20283() + GetType().FullName);
	if (Closed != null)
	{
	    Closed(this, EventArgs.Empty);
	}
    }

    public object FindChild(string name)
    {
	foreach (object item in Children)
	{
	    // Returns the first child whose name is exactly equal, or null when none matches.
	    if (typeof(ComWrapperBase).IsAssignableFrom(item.GetType()) && ((ComWrapperBase) item).GetObjectName() == name)
	    {
		return item;
	    }
	}
	return null;
    }

    ~ComWrapperBase()
    {
	// Release(!isDisposed) runs only when Dispose has not happened yet; a disposed wrapper
	// releases nothing here.
	Release(!isDisposed);
    }
}
