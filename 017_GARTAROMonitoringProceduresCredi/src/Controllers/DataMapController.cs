/*
 * Turns rows from an IDataReader into TabItemInfo objects or claim-id lists for the data-access
 * classes. ParseTabItem maps one row by column name, so it accepts any SELECT whose aliases match
 * the expected names, in any order. GetTabItems and GetTabItem advance the reader and hand each
 * row to it, while GetListClaimId reads ids directly. Readers are advanced here but not closed;
 * the caller owns and disposes them.
 */
namespace GARTARO.MonitoringProcedures.CreditorClaim.Controllers
{
    using System;
    using System.Collections.Generic;
    using System.Data;

    using GARTARO.MonitoringProcedures.CreditorClaim.Models;
    using GARTARO.DBHelpers;
    using System.Text;

    internal class DataMapController
    {
        public static List<TabItemInfo> GetTabItems(IDataReader reader)
        {
            List<TabItemInfo> items = new List<TabItemInfo>();
            // Reads to the end, so the reader is exhausted on return and an empty result gives an
            // empty list.
            while (reader.Read())
                items.Add(ParseTabItem(reader));
            return items;
        }

        /// <summary>
        /// Reads every row and keeps the last one parsed. It returns null for an empty result, and
        /// the final row if the query yields several.
        /// </summary>
        public static TabItemInfo GetTabItem(IDataReader reader)
        {
            TabItemInfo item = null;
            while (reader.Read())
                item = ParseTabItem(reader);
            return item;
        }

        /// <summary>
        /// Columns are matched by name, not position, and any name not listed is ignored. A NULL
        /// column is skipped, leaving that property at whatever value TabItemInfo gave it. Each
        /// case writes into a nested object such as ManagerProcedure or Claim, so TabItemInfo must
        /// already have created them. The typed getters also need each column's stored type to
        /// match; for example, the *_efrsb_identity columns must come back as Guid.
        /// </summary>
        public static TabItemInfo ParseTabItem(IDataReader reader)
        {
            TabItemInfo item = new TabItemInfo();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                    continue;
                switch (reader.GetName(i))
                {
                    case "mp_manproc_id":
                        item.ManagerProcedure.ManProcId = reader.GetGuid(i);
                        break;
                    case "d_deptor_id":
                        item.ManagerProcedure.DebtorId = reader.GetGuid(i);
                        break;
                    case "d_name":
                        item.ManagerProcedure.DebtorName = reader.GetString(i);
                        break;
                    case "p_procedure_id":
                        item.ManagerProcedure.ProcedureId = reader.GetGuid(i);
                        break;
                    case "p_shortname":
                        item.ManagerProcedure.ProcedureShortName = reader.GetString(i);
                        break;
                    case "m_lastname":
                        item.Manager.LastName = reader.GetString(i);
                        break;
                    case "m_firstname":
                        item.Manager.FirstName = reader.GetString(i);
                        break;
                    case "m_middlename":
                        item.Manager.MiddleName = reader.GetString(i);
                        break;
                    case "c_type_id":
                        item.Creditor.TypeId = reader.GetGuid(i);
                        break;
                    case "c_firstname":
                        item.Creditor.FirstName = reader.GetString(i);
                        break;
                    case "c_lastname":
                        item.Creditor.LastName = reader.GetString(i);
                        break;
                    case "c_middlename":
                        item.Creditor.MiddleName = reader.GetString(i);
                        break;
                    case "c_shortname":
                        item.Creditor.Shortname = reader.GetString(i);
                        break;
                    case "cc_claim_id":
                        item.Claim.ClaimId = reader.GetGuid(i);
                        break;
                    case "cc_claim_sum":
                        item.Claim.ClaimSum = reader.GetDecimal(i);
                        break;
                    case "cc_receipt_date":
                        item.Claim.ClaimReceiptDate = reader.GetDateTime(i);
                        break;
                    case "cc_include":
                        item.Claim.IsIncluded = reader.GetBoolean(i);
                        break;
                    case "cc_date_in":
                        item.Claim.ClaimDateIn = reader.GetDateTime(i);
                        break;
                    case "cc_review_sent":
                        // The raw value is turned into text and parsed, so either a number or a
                        // member name is accepted; "2" becomes the member whose value is 2. If
                        // parsing fails, TryParse leaves the default value 0 in statusReviewSend,
                        // and that value is assigned anyway.
                        OBVEVO.Domain.CreditorClaim.ClaimReviewSent statusReviewSend;
                        Enum.TryParse(reader.GetValue(i).ToString(), out statusReviewSend);
                        item.Claim.ClaimReviewSent = statusReviewSend;
                        break;
                    case "cc_commitment":
                        item.Claim.ClaimCommitment = reader.GetString(i);
                        break;
                    case "ed25_id":
                        item.ReceivingCreditorDemand.Id = reader.GetGuid(i);
                        break;
                    case "ed25_message_number":
                        item.ReceivingCreditorDemand.MessageNumber = reader.GetString(i);
                        break;
                    case "ed25_message_date":
                        item.ReceivingCreditorDemand.MessageDate = reader.GetDateTime(i);
                        break;
                    case "ed25_message_efrsb_identity":
                        item.ReceivingCreditorDemand.MessageGuidText = reader.GetGuid(i);
                        break;
                    case "ed26_id":
                        item.CreditorsDemandRegistered.Id = reader.GetGuid(i);
                        break;
                    case "ed26_message_number":
                        item.CreditorsDemandRegistered.MessageNumber = reader.GetString(i);
                        break;
                    case "ed26_message_date":
                        item.CreditorsDemandRegistered.MessageDate = reader.GetDateTime(i);
                        break;
                    case "ed26_message_efrsb_identity":
                        item.CreditorsDemandRegistered.MessageGuidText = reader.GetGuid(i);
                        break;
                    default:
                        break;
                }

            }
            return item;
        }

        /// <summary>
        /// Every non-NULL column of every row is read as a Guid and added, so the query must select
        /// only Guid columns. With one claim_id column, three rows give three ids in reader order,
        /// and NULL ids are dropped.
        /// </summary>
        public static List<Guid> GetListClaimId(IDataReader reader)
        {
            var list = new List<Guid>();

            while (reader.Read())
            {
                for (int i = 0; i < reader.FieldCount; i++)
                    if (!reader.IsDBNull(i))
                        list.Add(reader.GetGuid(i));
            }
            return list;
        }

    }
}
