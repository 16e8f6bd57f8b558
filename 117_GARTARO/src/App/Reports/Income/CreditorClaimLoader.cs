/*
 * Loads, for one procedure and report date, the creditor claims and their payment history used in
 * a report, over a connection supplied at construction. Two query builders share the same registry
 * and claim filters, plus a part3 switch that keeps queues 1, 2, 3 and 10 or adds 41 to 44. The
 * load methods bind the procedure id and the report date with its time cut off, then map each row
 * by column name. Any failure surfaces as a BOException wrapping the cause.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Claims;
using App.Exchange;
using OBVEVO.Data;

namespace App.Reports.Income
{
    class CreditorClaimLoader
    {
        /// <summary>
        /// Owned by the caller; this class never opens, closes or disposes it, and each load
        /// creates and disposes its own command.
        /// </summary>
        private readonly IDbConnection _conn;

        public CreditorClaimLoader(IDbConnection conn)
        {
            _conn = conn;
        }

        private static string GetClaimsSql(bool part3)
        {
            var query = new StringBuilder();
            query.AppendLine("SELECT CC.claim_id, CC.registry_id, CC.claim_sum, CC.claim_date, CC.date_in, CC.claim_group_id, ");
            // The creditor name is the short name unless that is null or empty, in which case the
            // full name is used, returned under the alias _name.
            query.AppendLine("IIf(C.shortname IS NULL OR C.shortname='', C.name, C.shortname) AS _name, C.inn, C.contact_id, ");
            query.AppendLine("CR.queue, CR.part, CC.claim_ref_id, CC.number_line, CC.status ");
            query.AppendLine("FROM (CreditorClaim CC ");
            query.AppendLine("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
            query.AppendLine("INNER JOIN Creditor C ON C.contact_id = CR.contact_id ");

            if (part3)
            {
                query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1,2,3,10) AND CC.root_id = CC.claim_id ");
            }
            else
            {
                query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1,2,3,10,41,42,43,44) AND CC.root_id = CC.claim_id ");
            }

            // Only root claims (root_id equal to claim_id) with no successor (next_id null),
            // status null or 1, the include flag set and no exclusion date are returned.
            query.AppendLine("AND (CC.status IS NULL OR CC.status = 1) AND CC.next_id IS NULL AND CC.include = TRUE ");
            // Claims with no date_in are kept regardless of the report date.
            query.AppendLine("AND CC.exclude_date IS NULL AND (CC.date_in is null OR CC.date_in <= @date_report)");

            return query.ToString();
        }

        /// <summary>
        /// Returns one ClaimExchange per matching claim in reader order; the query has no ORDER BY,
        /// so the order is whatever the database returns.
        /// </summary>
        public List<ClaimExchange> LoadCreditorClaims(Guid manProcId, DateTime dateRepot, bool part3)
        {
            var result = new List<ClaimExchange>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = GetClaimsSql(part3);

                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    // Only the date part is bound, so the comparison runs against midnight at the
                    // start of the report day and the time of day passed in has no effect.
                    cmd.AddParameterWithValue("@date_report", dateRepot.Date, DbType.DateTime);
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var t = ReadClaim(rdr);
                            // Applied after ReadClaim, so a claim that refers to another claim is
                            // reported in part 3 whatever CR.part holds.
                            if (t.ClaimRefId != null) t.Part = 3;
                            result.Add(t);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении требований РТК, для отчёта АУ.", ex);
            }
        }

        /// <summary>
        /// Maps each non-null column by name, so null columns leave the matching property at its
        /// default and names not in the switch are ignored.
        /// </summary>
        private ClaimExchange ReadClaim(IDataReader reader)
        {
            var result = new ClaimExchange();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) continue;

                var name = reader.GetName(i);
                switch (name)
                {
                    case "claim_id":
                        result.ClaimId = reader.GetGuid(i);
                        break;
                    case "registry_id":
                        result.RegistryId = reader.GetGuid(i);
                        break;
                    case "claim_sum":
                        result.ClaimSum = reader.GetDecimal(i);
                        break;
                    case "claim_date":
                        result.ClaimDate = reader.GetDateTime(i);
                        break;
                    case "claim_group_id":
                        result.ClaimGroupId = reader.GetGuid(i);
                        break;
                    case "_name":
                        result.CreditorName = reader.GetString(i);
                        break;
                    case "inn":
                        result.CreditorInn = reader.GetString(i);
                        break;
                    case "queue":
                        // Convert.ToByte accepts any integral column type; a value above 255 would
                        // throw OverflowException, which surfaces as a BOException.
                        result.Queue = Convert.ToByte(reader.GetValue(i));
                        break;
                    case "part":
                        result.Part = Convert.ToByte(reader.GetValue(i));
                        break;
                    case "date_in":
                        result.DateIn = reader.GetDateTime(i);
                        break;
                    case "claim_ref_id":
                        result.ClaimRefId = reader.GetGuid(i);
                        break;
                    case "contact_id":
                        result.ContactId = reader.GetGuid(i);
                        break;
                    case "number_line":
                    {
                        // number_line and status are accepted as byte, short, int or long; any
                        // other type skips the column and leaves the property unset.
                        var o = reader.GetValue(i);
                        if (o is byte bt)
                            result.NumberLine = bt;
                        else if (o is short srt)
                            result.NumberLine = srt;
                        else if (o is int it)
                            result.NumberLine = it;
                        else if (o is long lg)
                            result.NumberLine = lg;
                        else continue;
                        break;
                    }
                    case "status":
                    {
                        var o = reader.GetValue(i);
                        if (o is byte bt)
                            result.Status = bt;
                        else if (o is short srt)
                            result.Status = srt;
                        else if (o is int it)
                            result.Status = it;
                        else if (o is long lg)
                            result.Status = lg;
                        else continue;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Selects every history column for payments on the same claims as GetClaimsSql, except
        /// that claim date_in is not checked and only root history rows (root_id equal to hist_id)
        /// are kept.
        /// </summary>
        private static string GetPaymentsSql(bool part3)
        {
            var query = new StringBuilder();
            query.AppendLine("SELECT CCH.* FROM ((CreditorClaimHistory CCH ");
            query.AppendLine("INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id) ");
            query.AppendLine("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
            if (part3)
            {
                query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1,2,3,10) ");
            }
            else
            {
                query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (1,2,3,10,41,42,43,44) ");
            }

            // Payments are cut by date_paid instead, compared with the bound report date
            // inclusively.
            query.AppendLine("AND CC.root_id = CC.claim_id AND CCH.root_id = CCH.hist_id AND CCH.date_paid <= @date_paid ");
            query.AppendLine("AND (CC.status IS NULL OR CC.status = 1) AND CC.next_id IS NULL AND CC.include = TRUE AND CC.exclude_date IS NULL");
            return query.ToString();
        }

        /// <summary>
        /// Returns payments in no set order; each entry carries ClaimId for matching it to the
        /// claims from LoadCreditorClaims.
        /// </summary>
        public List<PaymentHistory> LoadCreditorPayments(Guid manProcId, DateTime raportDate, bool part3)
        {
            var result = new List<PaymentHistory>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = GetPaymentsSql(part3);

                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    // As in the claim query, the time of day is dropped, so the comparison is
                    // against midnight at the start of the report day.
                    cmd.AddParameterWithValue("@date_paid", raportDate.Date, DbType.DateTime);

                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var payment = ReadPayment(rdr);
                            result.Add(payment);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении погашений требований РТК, для отчёта АУ.", ex);
            }
        }

        /// <summary>
        /// Reads the five history columns it knows; the other columns returned by CCH.* are
        /// skipped, and null columns keep their defaults.
        /// </summary>
        private PaymentHistory ReadPayment(IDataReader reader)
        {
            var result = new PaymentHistory();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) continue;
                switch (reader.GetName(i))
                {
                    case "hist_id":
                        result.HistId = reader.GetGuid(i);
                        break;
                    case "claim_id":
                        result.ClaimId = reader.GetGuid(i);
                        break;
                    case "sum_paid":
                        result.SumPaid = reader.GetDecimal(i);
                        break;
                    case "date_paid":
                        result.DatePaid = reader.GetDateTime(i);
                        break;
                    case "outcome_id":
                        result.OutcomeId = reader.GetGuid(i);
                        break;
                }
            }
            return result;
        }
    }
}
