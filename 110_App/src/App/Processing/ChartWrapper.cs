/*
 * Wraps a table source. Table reuses one ComProxy child and re-attaches it to the current property
 * value on each call, while Row builds a new wrapper for every requested index.
 */
using App.Csv;
using App.Import2;
using App.Resources;
using Contracts;

namespace App.Processing;

internal class ChartWrapper : ComWrapperBase, ITableSource
{
    private ComProxy proxy;

    public ChartWrapper(object parent)
	: base(parent)
    {

    }

    public IWorksheetHost Table()
    {
	if (proxy == null)
	{
	    proxy = new ComProxy(this);
	}
	return (IWorksheetHost) ((ComWrapperBase) proxy).Attach(GetProperty(StringTable.GetString2051()));
    }

    public IContentInfo Row(int index)
    {
	return (IContentInfo) new MetadataObject(this).Attach(Invoke(StringTable.GetString23323(), index));
    }
}
