/*
 * Internal reader that checks header columns and turns string arrays into items.
 */
using System.Collections.Generic;

namespace Persistence
{
	internal interface IItemReader<TItem>
	{
		string ReadHeader();
		bool Contains(string column);
		bool ContainsAll(string[] columns);
		IEnumerable<TItem> ReadAll();
		TItem ReadItem(string[] values);
	}
}
