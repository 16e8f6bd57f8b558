/*
 * Holds one page of results for a paged query: the items, a total count, and the page number and
 * size used to fetch them.
 */
using System.Collections.Generic;

namespace App.Mail.Tracking
{
	/// <summary>
	/// TItem must be a reference type. The items stay as whatever sequence the setter receives, and
	/// none of the four values is checked against the others.
	/// </summary>
	public class PagedResult<TItem> where TItem : class
	{
		private IEnumerable<TItem> items;

		private int totalCount;

		private int pageNumber;

		private int pageSize;

		[global::System.Runtime.CompilerServices.SpecialName]
		public IEnumerable<TItem> GetItems()
		{
			return this.items;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetItems(IEnumerable<TItem> value)
		{
			this.items = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public int GetTotalCount()
		{
			return this.totalCount;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetTotalCount(int value)
		{
			this.totalCount = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public int GetPageNumber()
		{
			return this.pageNumber;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetPageNumber(int value)
		{
			this.pageNumber = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public int GetPageSize()
		{
			return this.pageSize;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetPageSize(int value)
		{
			this.pageSize = value;
		}
	}
}
