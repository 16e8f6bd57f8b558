/*
 * Loads the current claims (registry queues 11 to 15) of one procedure, their payments up to a
 * report date, and a map of transaction confirmations, all over a connection given at
 * construction. Each loader builds its SQL, binds the procedure id and date as parameters, reads
 * rows by column name into plain records and wraps any failure in a BOException. Nothing here
 * joins payments to claims or claims to transactions; the records carry ClaimId and TransactionId
 * for that.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Claims;
using App.Payments;
using OBVEVO.Data;

namespace App.Summaries
{
    class CurrentClaimLoader
    {
        /// <summary>
        /// Supplied by the caller; never opened, closed or disposed here.
        /// </summary>
        private readonly IDbConnection _conn;

        public CurrentClaimLoader(IDbConnection conn)
        {
            _conn = conn;
        }

        public List<ClaimRecord> LoadCurrentClaims(Guid manProcId, DateTime raportDate)
        {
            var query = new StringBuilder();
            query.AppendLine("SELECT CC.*, IIf(C.shortname IS NULL OR C.shortname='', C.name, C.shortname) AS _name, ");
            query.AppendLine("CR.queue, C.inn ");
            query.AppendLine("FROM (CreditorClaim CC ");
            query.AppendLine("INNER JOIN CreditorRegistry CR ON CC.registry_id=CR.registry_id) ");
            query.AppendLine("INNER JOIN Creditor C ON C.contact_id = CR.contact_id ");
            // Only root claims of root registry entries are taken, up to the report date
            // inclusive; no status, include or exclusion filter applies, unlike the claims loaded
            // by CreditorClaimLoader.
            query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (11,12,13,14,15) AND CC.root_id = CC.claim_id AND CR.root_id = CR.registry_id AND CC.claim_date <= @claim_date ");
            // Claims come back in claim date order, with ties broken by the time they were added.
            query.AppendLine("ORDER BY CC.claim_date, CC.datetime_added");

            var result = new List<ClaimRecord>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    // Bound with its time of day, unlike the loaders in CreditorClaimLoader which
                    // use only the date, so the cut-off is the exact moment passed in.
                    cmd.AddParameterWithValue("@claim_date", raportDate, DbType.DateTime);
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var t = ReadClaim(rdr);
                            result.Add(t);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при загрузке данных по текущим требованиям для отчёта АУ.", ex);
            }
        }

        /// <summary>
        /// Maps non-null columns by name into a ClaimRecord; claim and commitment are read as
        /// strings, and columns of CC.* not listed are skipped.
        /// </summary>
        private ClaimRecord ReadClaim(IDataReader reader)
        {
            var result = new ClaimRecord();
            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i)) continue;
                switch (reader.GetName(i))
                {
                    case "claim_id":
                        result.ClaimId = reader.GetGuid(i);
                        break;
                    case "registry_id":
                        result.RegistryId = reader.GetGuid(i);
                        break;
                    case "_name":
                        result.CreditorName = reader.GetString(i);
                        break;
                    case "claim":
                        result.Claim = reader.GetString(i);
                        break;
                    case "commitment":
                        result.Commitment = reader.GetString(i);
                        break;
                    case "claim_sum":
                        result.ClaimSum = reader.GetDecimal(i);
                        break;
                    case "inn":
                        result.CreditorInn = reader.GetString(i);
                        break;
                    // Convert.ToByte accepts any integral type for queue; the query filter limits
                    // values to 11 to 15.
                    case "queue":
                        result.Queue = Convert.ToByte(reader.GetValue(i));
                        break;
                    case "transaction_id":
                        result.TransactionId = reader.GetGuid(i);
                        break;
                    case "claim_date":
                        result.ClaimDate = reader.GetDateTime(i);
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns history rows for the same root claims of queues 11 to 15 with date_paid not
        /// later than raportDate, in no set order. Unlike GetPaymentsSql in CreditorClaimLoader,
        /// all history rows are taken, not only those whose root_id equals hist_id.
        /// </summary>
        public List<PaymentRecord> LoadCurrentClaimPayments(Guid manProcId, DateTime raportDate)
        {
            var query = new StringBuilder();
            query.AppendLine("SELECT CCH.* FROM ((CreditorClaimHistory CCH ");
            query.AppendLine("INNER JOIN CreditorClaim CC ON CC.claim_id = CCH.claim_id) ");
            query.AppendLine("INNER JOIN CreditorRegistry CR ON CR.registry_id = CC.registry_id) ");
            query.AppendLine("WHERE CR.manproc_id = @manproc_id AND CR.queue IN (11,12,13,14,15) AND CC.root_id = CC.claim_id AND CR.root_id = CR.registry_id AND CCH.date_paid <= @date_paid");

            var result = new List<PaymentRecord>();
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();

                    cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
                    cmd.AddParameterWithValue("@date_paid", raportDate, DbType.DateTime);
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            var t = ReadPayment(rdr);
                            result.Add(t);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при загрузке данных по погашениям текущих требованиий для отчёта АУ.", ex);
            }
        }

        /// <summary>
        /// Copies the five known history columns; null columns keep the record's defaults.
        /// </summary>
        private PaymentRecord ReadPayment(IDataReader reader)
        {
            var result = new PaymentRecord();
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
                    case "outcome_id":
                        result.OutcomeId = reader.GetGuid(i);
                        break;
                    case "date_paid":
                        result.DatePaid = reader.GetDateTime(i);
                        break;
                    case "sum_paid":
                        result.SumPaid = reader.GetDecimal(i);
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// Maps each transaction of the procedure to its outcome_is_confirmed flag, read as false
        /// when null.
        /// </summary>
        public Dictionary<Guid, bool> LoadTransactionConfirmations(Guid manProcId)
        {
            var result = new Dictionary<Guid, bool>();
            // The command is built before the try, so a failure while creating it is not wrapped
            // in BOException; the using below disposes it.
            var cmd = ПроводкиПоОтчетуАу(manProcId);

            try
            {
                using (cmd)
                {
                    using (var rdr = cmd.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            // These defaults stand when a column is null, so a row with a null
                            // transaction_id is stored under Guid.Empty.
                            var transactionId = Guid.Empty;
                            var outcomeIsConfirmed = false;
                            for (var i = 0; i < rdr.FieldCount; i++)
                            {
                                if (rdr.IsDBNull(i))
                                    continue;

                                switch (rdr.GetName(i))
                                {
                                    case "transaction_id":
                                        transactionId = rdr.GetGuid(i);
                                        break;
                                    case "outcome_is_confirmed":
                                        outcomeIsConfirmed = rdr.GetBoolean(i);
                                        break;
                                }
                            }

                            // Dictionary.Add throws on a repeated key, so two rows with the same
                            // transaction id, or two with null ids, end the load with a
                            // BOException.
                            result.Add(transactionId, outcomeIsConfirmed);
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при получении денежных операций для отчёта АУ.", ex);
            }
        }

        /// <summary>
        /// Creates a command bound to the procedure id without disposing it; the caller must
        /// dispose it.
        /// </summary>
        private IDbCommand ПроводкиПоОтчетуАу(Guid manProcId)
        {
            var query = new StringBuilder();
            query.AppendLine("SELECT T.transaction_id, T.outcome_is_confirmed FROM AccountTransaction T ");
            query.AppendLine("INNER JOIN Account A ON A.account_id = T.account_id ");
            query.AppendLine("WHERE A.manproc_id = @manproc_id");

            var cmd = _conn.CreateCommand();
            cmd.CommandText = query.ToString();
            cmd.AddParameterWithValue("@manproc_id", manProcId, DbType.Guid);
            return cmd;
        }
    }
}
