/*
 * Holds one creditor claim as loaded from storage. It is filled either from a data reader by
 * column name or from a typed CreditorClaimRow with fewer fields. Null and unknown columns are
 * skipped, so unfilled properties keep their defaults, for example Guid.Empty, DateTime.MinValue,
 * zero or null. The contact row and builder flag are excluded from JSON, and all other public
 * properties serialize.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Newtonsoft.Json;
using OBVEVO.Data;

namespace Interop.Elrolor.Model.CreditorClaim
{
    public class CreditorClaimInfo
    {
        public Guid Id { get; set; }

        public DateTime DateIn { get; set; }

        public DateTime? ReceivingDate { get; set; }

        public bool IsInclude { get; set; }

        public decimal Sum { get; set; }

        public decimal? StatedClaimAmount { get; set; }

        public string OccurrenceReason { get; set; }

        public string OccurrenceReasonDocNumber { get; set; }

        public DateTime? OccurenceReasonDocDate { get; set; }

        public string InclusionReason { get; set; }

        public string ObligationType { get; set; }

        public Guid ClaimRefId { get; set; }

        public int Queue { get; set; }

        public int Part { get; set; }

        public Guid ContactId { get; set; }

        [JsonIgnore]
        public ContactDS.ContactRow ContactRow { get; set; }

        [JsonIgnore]
        public bool IsBuilderDebtor { get; set; }

        public CreditorClaimInfo(IDataReader reader)
        {

            for (int i = 0; i < reader.FieldCount; i++)
            {
                // Skipping DBNull avoids the exception the typed getters throw on a null column
                // and leaves the property at its default.
                if (!reader.IsDBNull(i))
                {
                    // Matching is by column name, so column order does not matter. Names must
                    // match exactly, because a string switch compares ordinally.
                    switch (reader.GetName(i))
                    {
                        case "claim_id":
                            Id = reader.GetGuid(i);
                            break;

                        case "date_in":
                            DateIn = reader.GetDateTime(i);
                            break;
                        // The receipt_date column feeds ReceivingDate, and "claim" below feeds
                        // OccurrenceReason, so the storage names differ from the model names.
                        case "receipt_date":
                            ReceivingDate = reader.GetDateTime(i);
                            break;
                        case "include":
                            IsInclude = reader.GetBoolean(i);
                            break;

                        case "claim_sum":
                            Sum = reader.GetDecimal(i);
                            break;
                        case "claim":
                            OccurrenceReason = reader.GetString(i);
                            break;
                        case "reason":
                            InclusionReason = reader.GetString(i);
                            break;
                        case "commitment":
                            ObligationType = reader.GetString(i);
                            break;
                        case "claim_ref_id":
                            ClaimRefId = reader.GetGuid(i);
                            break;
                        case "stated_claim_amount":
                            StatedClaimAmount = reader.GetDecimal(i);
                            break;
                        case "queue":
                            // The value may arrive boxed as byte or short, for example 3 stored in
                            // a one-byte column. Any other type, such as int, leaves Queue at 0.
                            switch (reader.GetValue(i))
                            {
                                case byte _queue:
                                    Queue = _queue;
                                    break;
                                case short _queue:
                                    Queue = _queue;
                                    break;
                            }
                            break;
                        case "part":
                            // Part is widened the same way as queue: only byte and short values
                            // reach it.
                            switch (reader.GetValue(i))
                            {
                                case byte _part:
                                    Part = _part;
                                    break;
                                case short _part:
                                    Part = _part;
                                    break;
                            }
                            break;
                        case "contact_id":
                            ContactId = reader.GetGuid(i);
                            break;
                        default:
                            break;
                    }
                }
            }

        }

        /// <summary>
        /// Leaves every property at its default for callers that fill it themselves.
        /// </summary>
        public CreditorClaimInfo()
        {

        }

        public CreditorClaimInfo(CreditorRegistryDS.CreditorClaimRow row)
        {
            // The Is…Null checks come first because reading a null column through a typed DataRow
            // property throws. Only these four fields are copied, and Id, DateIn and the rest stay
            // at their defaults.
            if (!row.Isclaim_sumNull()) Sum = row.claim_sum;
            if (!row.Isreceipt_dateNull()) ReceivingDate = row.receipt_date;
            if (!row.IsclaimNull()) OccurrenceReason = row.claim;
            if (!row.IscommitmentNull()) ObligationType = row.commitment;
        }
    }
}
