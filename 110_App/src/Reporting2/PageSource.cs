/*
 * Carries the rows and deal number that PageSplitter.ApplyValue lays out into pages, storing only
 * the two constructor arguments.
 */
using CreditorRegistry;
using System.Runtime.InteropServices;

namespace Reporting2;


[ComVisible(true)]
public class PageSource
{
	internal InternalDataSet.FlagColumnIndex PageSources;

	internal string DealNumber;

	public PageSource(string dealNumber, InternalDataSet.FlagColumnIndex sources)
	{
		PageSources = sources;
		DealNumber = dealNumber;
	}
}
