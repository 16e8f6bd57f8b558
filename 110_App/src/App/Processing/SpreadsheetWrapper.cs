/*
 * Wraps a worksheet view. Sheet3 hands out one cached ComProxy child, and the other methods call
 * view members by name, unboxing doubles or reading flags through ComBoolConverter. Several
 * methods share one member name and differ only in the arguments they pass, for example Caption,
 * Scroll and Zoom(ICellStyle). Style and settings arguments are unwrapped to their COM objects
 * before the call, and Parent wraps its result in a new MetadataObject.
 */
using System;
using System.Runtime.InteropServices;
using App.Csv;
using App.Import2;
using App.Resources;
using Contracts;

namespace App.Processing;

[ComVisible(true)]
public class SpreadsheetWrapper : ComWrapperBase, IWorksheetView
{
    private ComProxy sheetProxy;

    public SpreadsheetWrapper(object parent)
	: base(parent)
    {

    }

    public IWorksheetHost Sheet3()
    {
	// The proxy is created once and re-attached on each call, so repeated calls keep a single
	// entry in Children.
	if (sheetProxy == null)
	{
	    sheetProxy = new ComProxy(this);
	}
	return (IWorksheetHost) ((ComWrapperBase) sheetProxy).Attach(GetProperty(StringTable.GetString2051()));
    }

    public void Zoom(DateTime from, DateTime to)
    {
	Invoke(StringTable.GetString23313(), from, to);
    }

    public void Zoom(ICellStyle style)
    {
	// The style must be a ComWrapperBase instance, or the cast throws InvalidCastException. Its
	// ComObject() is passed, so the COM member receives the underlying object.
	Invoke(StringTable.GetString23314(), ((ComWrapperBase) style).ComObject());
    }

    public void Caption(string caption)
    {
	Invoke(StringTable.GetString23314(), caption);
    }

    public double Span(DateTime from, DateTime to)
    {
	return (double) Invoke(StringTable.GetString23316(), from, to);
    }

    public void Scroll(string first, string second, int count, bool flag)
    {
	Invoke(StringTable.GetString23314(), first, second, count, ComBoolConverter.ToComBool(flag));
    }

    public double Width()
    {
	return (double) Invoke(StringTable.GetString23315());
    }

    public double Width2()
    {
	return (double) Invoke(StringTable.GetString23316());
    }

    public bool Within(DateTime from, DateTime to, string text)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23316(), from, to, text));
    }

    public double Offset(string text)
    {
	return (double) Invoke(StringTable.GetString23319(), text);
    }

    public double Top()
    {
	return (double) Invoke(StringTable.GetString23319());
    }

    public double Bottom()
    {
	return (double) Invoke(StringTable.GetString23321());
    }

    public bool IsPrinted()
    {
	// The result is unboxed as double before the flag test, so this member must return a boxed
	// Double.
	return ComBoolConverter.IsComTrue((double) Invoke(StringTable.GetString23285()));
    }

    public double Ratio(string text)
    {
	return (double) Invoke(StringTable.GetString23285(), text);
    }

    public bool Check(int index, string text)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23285(), index, text));
    }

    public void Move(int index)
    {
	Invoke(StringTable.GetString23324(), index);
    }

    public void Freeze()
    {
	Invoke(StringTable.GetString23317());
    }

    public void Set(int value, string text)
    {
	// The seven arguments keep fixed positions, with the value first and the text sixth. The zeros
	// here go out as 32-bit integers, while the other overload sends double zeros.
	Invoke(StringTable.GetString23317(), value, 0, 0, 0, 0, text, 0);
    }

    public void Set(object value, string text)
    {
	Invoke(StringTable.GetString23317(), value, 0.0, 0.0, 0.0, 0.0, text, 0.0);
    }

    public string Name()
    {
	return (string) Invoke(StringTable.GetString23325());
    }

    public string Column(int index)
    {
	return (string) Invoke(StringTable.GetString23325(), index);
    }

    public bool IsFull()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23326()));
    }

    public bool IsVisible()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23318()));
    }

    public bool IsVisibleAt(int index)
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23318(), index));
    }

    public bool Select(int index, ITextSettings settings)
    {
	// Passes the index, a zero, and the COM object behind settings, which must be a
	// ComWrapperBase.
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23318(), index, 0, ((ComWrapperBase) settings).ComObject()));
    }

    public double Scale2(string text)
    {
	return (double) Invoke(StringTable.GetString23322(), text);
    }

    public double Left()
    {
	return (double) Invoke(StringTable.GetString23320());
    }

    public double Right()
    {
	return (double) Invoke(StringTable.GetString23322());
    }

    public double Margin()
    {
	return (double) Invoke(StringTable.GetString23284());
    }

    public double Offset2(string text)
    {
	return (double) Invoke(StringTable.GetString23320(), text);
    }

    public double Scale(string text)
    {
	return (double) Invoke(StringTable.GetString23321(), text);
    }

    public double Scale(int index)
    {
	return (double) Invoke(StringTable.GetString23321(), index);
    }

    public double Scale(string first, string second)
    {
	return (double) Invoke(StringTable.GetString23321(), first, second);
    }

    public IContentInfo Parent()
    {
	// Each call builds a new MetadataObject constructed with this wrapper as its parent.
	return (IContentInfo) new MetadataObject(this).Attach(Invoke(StringTable.GetString23323()));
    }

    public bool IsLocked()
    {
	return ComBoolConverter.IsComTrue(Invoke(StringTable.GetString23327()));
    }

    public object Context()
    {
	// Context is read as a property and returned without conversion or wrapping.
	return GetProperty(StringTable.GetString23328());
    }
}
