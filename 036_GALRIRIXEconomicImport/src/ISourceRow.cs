/*
 * One source row, returning a column's value as text by its index.
 */
namespace GALRIRIX.Economic.Import
{
	public interface ISourceRow
	{		
		string GetColumnValue(int icolumn);		
	}
}
