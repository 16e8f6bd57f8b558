/*
 * Groups the inputs of a paged query: a page number, a row limit, an optional session GUID and
 * four Priority values used as filters. Each value is a private field exposed through a get/set
 * method pair with no validation, so the code that builds the object decides which combinations
 * make sense.
 */
using System;

namespace App.Mail.Tracking
{
	internal class QueryParameters
	{
		/// <summary>
		/// The page number and the row limit start at zero, and no range is enforced on either.
		/// </summary>
		private int pageNumber;

		private int rowLimit;

		/// <summary>
		/// Nullable, so having no session shows as HasValue being false rather than as a sentinel
		/// GUID. Callers must check HasValue before they read Value.
		/// </summary>
		private global::System.Nullable<global::System.Guid> sessionId;

		/// <summary>
		/// The four filters hold default(Priority) until their setters run, and nothing here orders
		/// or compares them.
		/// </summary>
		private global::App.Mail.Tracking.Priority primaryFilter;

		private global::App.Mail.Tracking.Priority secondaryFilter;

		private global::App.Mail.Tracking.Priority tertiaryFilter;

		private global::App.Mail.Tracking.Priority extraFilter;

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
		public int GetRowLimit()
		{
			return this.rowLimit;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetRowLimit(int value)
		{
			this.rowLimit = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::System.Nullable<global::System.Guid> GetSessionId()
		{
			return this.sessionId;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetSessionId(global::System.Nullable<global::System.Guid> value)
		{
			this.sessionId = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::App.Mail.Tracking.Priority GetPrimaryFilter()
		{
			return this.primaryFilter;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetPrimaryFilter(global::App.Mail.Tracking.Priority value)
		{
			this.primaryFilter = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::App.Mail.Tracking.Priority GetSecondaryFilter()
		{
			return this.secondaryFilter;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetSecondaryFilter(global::App.Mail.Tracking.Priority value)
		{
			this.secondaryFilter = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::App.Mail.Tracking.Priority GetTertiaryFilter()
		{
			return this.tertiaryFilter;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetTertiaryFilter(global::App.Mail.Tracking.Priority value)
		{
			this.tertiaryFilter = value;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public global::App.Mail.Tracking.Priority GetExtraFilter()
		{
			return this.extraFilter;
		}

		[global::System.Runtime.CompilerServices.SpecialName]
		public void SetExtraFilter(global::App.Mail.Tracking.Priority value)
		{
			this.extraFilter = value;
		}
	}
}
