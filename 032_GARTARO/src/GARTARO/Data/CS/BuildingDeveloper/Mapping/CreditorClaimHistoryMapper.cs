/*
 * Copies a creditor claim history entry between its typed dataset row and the CreditorClaimHistory
 * model in both directions. Reading checks each nullable column's Is...Null flag first and yields
 * null instead of reading the column. Writing fills a row the caller supplies. Columns without a
 * null check are always assigned. Nullable columns are assigned only when the model holds a value.
 */
using OBVEVO.Data;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using System;

namespace GARTARO.Data.CS.BuildingDeveloper.Mapping
{
    public static class CreditorClaimHistoryMapper
    {
        /// <summary>
        /// The Is...Null checks stand before each nullable column read because a typed row raises
        /// an exception when a DBNull column is read through its property.
        /// </summary>
        public static CreditorClaimHistory Map(this CreditorRegistryDS.CreditorClaimHistoryRow row) => new CreditorClaimHistory()
        {
            Id = row.hist_id,
            ClaimId = row.claim_id,
            RootId = row.root_id,
            Number = row.Isnumber_lineNull() ? null : (System.Int64?)row.number_line,
            Note = row.note,
            Comment = row.comment,
            DateIn = row.Isdate_inNull() ? null : (DateTime?)row.date_in,
            DatePaid = row.Isdate_paidNull() ? null : (DateTime?)row.date_paid,
            SumPaid = row.Issum_paidNull() ? null : (Decimal?)row.sum_paid,
            SumRest = row.Issum_restNull() ? null : (Decimal?)row.sum_rest,
            PrevId = row.Isprev_idNull() ? null : (Guid?)row.prev_id,
            NextId = row.Isnext_idNull() ? null : (Guid?)row.next_id,
            OutcomeId = row.Isoutcome_idNull() ? null : (Guid?)row.outcome_id,
            LinkToNext = row.link_to_next
        };

        public static CreditorRegistryDS.CreditorClaimHistoryRow Map(this CreditorClaimHistory claimHist, CreditorRegistryDS.CreditorClaimHistoryRow row)
        {
            row.hist_id = claimHist.Id;
            row.claim_id = claimHist.ClaimId;
            row.root_id = claimHist.RootId;
            // Number is a long but passes through int here, so a value outside the int range does
            // not survive. In an unchecked context, 3000000000 becomes -1294967296.
            if (claimHist.Number.HasValue) row.number_line = (int)claimHist.Number.Value;
            row.note = claimHist.Note;
            row.comment = claimHist.Comment;
            // Null model fields skip their assignment rather than writing DBNull. A fresh row
            // keeps its column default, and a reused row keeps its earlier value.
            if (claimHist.DateIn.HasValue) row.date_in = claimHist.DateIn.Value;
            if (claimHist.DatePaid.HasValue) row.date_paid = claimHist.DatePaid.Value;
            if (claimHist.SumPaid.HasValue) row.sum_paid = claimHist.SumPaid.Value;
            if (claimHist.SumRest.HasValue) row.sum_rest = claimHist.SumRest.Value;
            row.link_to_next = claimHist.LinkToNext;
            if (claimHist.PrevId.HasValue) row.prev_id = claimHist.PrevId.Value;
            if (claimHist.NextId.HasValue) row.next_id = claimHist.NextId.Value;
            if (claimHist.OutcomeId.HasValue) row.outcome_id = claimHist.OutcomeId.Value;
            return row;
        }
    }
}
