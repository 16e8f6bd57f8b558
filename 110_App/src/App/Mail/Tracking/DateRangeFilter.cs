/*
 * Holds the date, paging, row-count and inclusion settings for a query as private fields behind
 * get/set method pairs. Only StartDate and EndDate are public properties, and each is read and
 * written through DateJsonConverter, so under Newtonsoft's default settings they are the only
 * values that appear in JSON. The constructor fills in a few defaults, and callers set the rest.
 */
using Newtonsoft.Json;
using System;

namespace App.Mail.Tracking
{
	public class DateRangeFilter
	{
		private bool includeWeekends;
		private bool includeHolidays;
		private bool includeArchived;
		private bool includeDeleted;

		private DateTime startDate;

		/// <summary>
		/// Nullable, so having no excluded date is kept apart from every real date; the constructor
		/// starts it at null.
		/// </summary>
		private DateTime? excludedDate;

		private int pageIndex;
		private int pageSize;
		private string filterText;
		private int minRows;

		private int maxRows;

		private DateTime endDate;

		private bool isSorted;

		public bool GetIncludeWeekends()
		{
			return this.includeWeekends;
		}

		public void SetIncludeWeekends(bool value)
		{
			this.includeWeekends = value;
		}

		public bool GetIncludeHolidays()
		{
			return this.includeHolidays;
		}

		public void SetIncludeHolidays(bool value)
		{
			this.includeHolidays = value;
		}

		public bool GetIncludeArchived()
		{
			return this.includeArchived;
		}

		public void SetIncludeArchived(bool value)
		{
			this.includeArchived = value;
		}

		public bool GetIncludeDeleted()
		{
			return this.includeDeleted;
		}

		public void SetIncludeDeleted(bool value)
		{
			this.includeDeleted = value;
		}

		[JsonConverter(typeof(global::App.DocumentScanning.JsonConverters.DateJsonConverter))]
		public DateTime StartDate
		{
			get
			{
				return this.startDate;
			}
			set
			{
				this.startDate = value;
			}
		}

		public DateTime? GetExcludedDate()
		{
			return this.excludedDate;
		}

		public void SetExcludedDate(DateTime? value)
		{
			this.excludedDate = value;
		}

		public int GetPageIndex()
		{
			return this.pageIndex;
		}

		public void SetPageIndex(int value)
		{
			this.pageIndex = value;
		}

		public int GetPageSize()
		{
			return this.pageSize;
		}

		public void SetPageSize(int value)
		{
			this.pageSize = value;
		}

		public string GetFilterText()
		{
			return this.filterText;
		}

		public void SetFilterText(string value)
		{
			this.filterText = value;
		}

		public int GetMinRows()
		{
			return this.minRows;
		}

		public void SetMinRows(int value)
		{
			this.minRows = value;
		}

		public int GetMaxRows()
		{
			return this.maxRows;
		}

		public void SetMaxRows(int value)
		{
			this.maxRows = value;
		}

		[JsonConverter(typeof(global::App.DocumentScanning.JsonConverters.DateJsonConverter))]
		public DateTime EndDate
		{
			get
			{
				return this.endDate;
			}
			set
			{
				this.endDate = value;
			}
		}

		public bool GetIsSorted()
		{
			return this.isSorted;
		}

		public void SetIsSorted(bool value)
		{
			this.isSorted = value;
		}

		/// <summary>
		/// DateTime.Now.Date drops the time, so StartDate starts at local midnight today. Fields
		/// not set here keep their type defaults: EndDate is DateTime.MinValue, the numbers are
		/// zero and filterText is null.
		/// </summary>
		public DateRangeFilter()
		{
			this.SetIncludeHolidays(true);
			this.SetIncludeDeleted(false);
			this.StartDate = DateTime.Now.Date;
			this.SetExcludedDate(null);
		}
	}
}
