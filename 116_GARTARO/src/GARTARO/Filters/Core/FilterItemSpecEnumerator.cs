/*
 * Walks a chain of specs linked through _next, starting from the given first spec; Current is null
 * before the first MoveNext and after Reset.
 */
using System.Collections;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	public class FilterItemSpecEnumerator: IEnumerator
	{
		private FilterItemSpec first;
		private FilterItemSpec current;

		public FilterItemSpecEnumerator(FilterItemSpec _first)
		{
			first = _first;
			current = null;
		}

		public object Current
		{
			get { return current; }
		}
		
		public void Reset()
		{
			current = null;
		}

		public bool MoveNext()
		{
			current = (current == null) ? first : current._next;
			return (current != null);
		}
	}
}
