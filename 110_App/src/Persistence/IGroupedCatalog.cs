/*
 * Internal catalog that groups class items under enum keys; it is loaded in bulk, indexed by key
 * and cleared.
 */
using System;
using System.Collections.Generic;

namespace Persistence
{
	internal interface IGroupedCatalog<TItem, TKey> where TItem : class where TKey : Enum
	{
		void Load22(IEnumerable<TItem> items);
		bool IsLoaded { get; }
		IEnumerable<TItem> this[TKey key] { get; }
		void Clear();
	}
}
