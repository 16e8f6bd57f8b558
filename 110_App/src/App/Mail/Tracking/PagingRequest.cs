/*
 * Describes a page request for a JSON service: an offset, a limit and four sort fields. Each
 * public property carries JsonProperty with its wire name, so the JSON keys stay the same even if
 * the C# names change.
 */
using Newtonsoft.Json;

namespace App.Mail.Tracking
{
	public class PagingRequest
	{
		private int offset;

		private int limit;

		private string sortProcedureName;

		private string sortProcedureStartDate;

		private string sortAmaProcedureCloseDate;

		private string sortAmaProcedureSwitchDate;

		/// <summary>
		/// Stored as given with no range check, so a negative offset or a zero limit passes through
		/// to the JSON unchanged.
		/// </summary>
		[global::Newtonsoft.Json.JsonProperty("offset")]
		public int Offset
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.offset;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.offset = value;
			}
		}

		[global::Newtonsoft.Json.JsonProperty("limit")]
		public int Limit
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.limit;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.limit = value;
			}
		}

		/// <summary>
		/// The four sort fields are plain strings, and no allowed values are enforced here. Under
		/// default serializer settings a null field is written as a JSON null.
		/// </summary>
		[global::Newtonsoft.Json.JsonProperty("sortProcedureName")]
		public string SortProcedureName
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.sortProcedureName;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.sortProcedureName = value;
			}
		}

		[global::Newtonsoft.Json.JsonProperty("sortProcedureStartDate")]
		public string SortProcedureStartDate
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.sortProcedureStartDate;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.sortProcedureStartDate = value;
			}
		}

		[global::Newtonsoft.Json.JsonProperty("sortAmaProcedureCloseDate")]
		public string SortAmaProcedureCloseDate
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.sortAmaProcedureCloseDate;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.sortAmaProcedureCloseDate = value;
			}
		}

		[global::Newtonsoft.Json.JsonProperty("sortAmaProcedureSwitchDate")]
		public string SortAmaProcedureSwitchDate
		{
			[global::System.Runtime.CompilerServices.SpecialName]
			get
			{
				return this.sortAmaProcedureSwitchDate;
			}

			[global::System.Runtime.CompilerServices.SpecialName]
			set
			{
				this.sortAmaProcedureSwitchDate = value;
			}
		}
	}
}
