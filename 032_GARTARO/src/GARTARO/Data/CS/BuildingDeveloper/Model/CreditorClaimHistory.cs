/*
 * A data contract for one entry in a creditor claim's history, holding amounts, dates and related
 * entry ids; hist_id and claim_id are required by the serializer.
 */
using System;
using System.Runtime.Serialization;


namespace GARTARO.Data.CS.BuildingDeveloper.Model
{
	[DataContract]
	public class CreditorClaimHistory
	{
		[DataMember(Name = "hist_id",IsRequired = true)]
		public Guid Id { get; set; }

		[DataMember(Name = "claim_id", IsRequired = true)]
		public Guid ClaimId { get; set; }

		[DataMember(Name = "number_line")]
		public long? Number { get; set; }

		/// <summary>
		/// The mass repayment view models fill only DateIn, DatePaid and Comment before handing an
		/// entry to the business object.
		/// </summary>
		[DataMember(Name = "date_in")]
		public DateTime? DateIn { get; set; }

		[DataMember(Name = "date_paid")]
		public DateTime? DatePaid { get; set; }

		[DataMember(Name = "comment")]
		public string Comment { get; set; }

		[DataMember(Name = "sum_paid")]
		public decimal? SumPaid { get; set; }

		[DataMember(Name = "note")]
		public string Note { get; set; }

		[DataMember(Name = "percent")]
		public decimal? Percent { get; set; }

		[DataMember(Name = "sum_rest")]
		public decimal? SumRest { get; set; }

		[DataMember(Name = "link_to_next")]
		public string LinkToNext { get; set; }

		/// <summary>
		/// RootId is a plain Guid, unlike the nullable NextId and PrevId, so a missing value reads
		/// as Guid.Empty.
		/// </summary>
		[DataMember(Name = "root_id")]
		public Guid RootId { get; set; }

		[DataMember(Name = "next_id")]
		public Guid? NextId { get; set; }

		[DataMember(Name = "prev_id")]
		public Guid? PrevId { get; set; }

		[DataMember(Name = "outcome_id")]
		public Guid? OutcomeId { get; set; }
	}
}
