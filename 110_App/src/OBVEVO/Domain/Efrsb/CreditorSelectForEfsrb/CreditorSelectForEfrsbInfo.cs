/*
 * Turns database result rows into creditor-and-claim records used to build EFRSB messages.
 * GetItems moves the reader forward row by row and hands each current row to ParseItem. ParseItem
 * walks every column and routes it by name: the procedure and registry ids go to this object, the
 * queue, part and cc_ columns go to the nested Claim, and the c_ columns go to the nested
 * Creditor. Creditor and Claim are created by their property initializers, so ParseItem can write
 * into them without null checks.
 */
using System.Collections.Generic;
using System.Data;
using System;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// информация о кредиторе и его требовании для создания сообщения для ЕФРСБ
    /// </summary>
    public class CreditorSelectForEfrsbInfo
    {
        /// <summary>
        /// информация о кредиторе
        /// </summary>
        public ContactInfo Creditor { get; set; } = new ContactInfo();
        
        /// <summary>
        /// информация о требовании
        /// </summary>
        public CreditorClaimInfo Claim { get; set; } = new CreditorClaimInfo();

        /// <summary>
        /// идентификатор процедуры
        /// </summary>
        public Guid ManagerProcedureId { get; set; }
        public Guid RegistryId { get; set; }

        /// <summary>
        /// Reads from the reader's current position to the end; each Read moves to the next row,
        /// and ParseItem reads only that row. The reader is left open for the caller, and an empty
        /// result gives an empty list.
        /// </summary>
        public static List<CreditorSelectForEfrsbInfo> GetItems(IDataReader reader)
        {
            List<CreditorSelectForEfrsbInfo> items = new List<CreditorSelectForEfrsbInfo>();
            while (reader.Read())
            {
                items.Add(ParseItem(reader));
            }
            return items;
        }

        /// <summary>
        /// парсинг из БД 
        /// </summary>
        /// <param name="reader"></param>
        /// <returns></returns>
        public static CreditorSelectForEfrsbInfo ParseItem(IDataReader reader)
        {
            CreditorSelectForEfrsbInfo row = new CreditorSelectForEfrsbInfo();
            // Columns are matched by name, so their order in the query does not matter, and names
            // not listed below are ignored. A NULL column is skipped and keeps its default:
            // Guid.Empty for ids, 0 for queue, part and sum, and null for strings and the nullable
            // claim fields.
            for (int index = 0; index < reader.FieldCount; index++)
            {
                if (reader.IsDBNull(index))
                    continue;

                string name = reader.GetName(index);
                switch (name)
                {
                    case "cr_manproc_id":
                        row.ManagerProcedureId = reader.GetGuid(index);
                        break;
                    case "cr_registry_id":
                        row.RegistryId = reader.GetGuid(index);
                        break;
                    case "cr_queue":
                        // The queue value may arrive as a byte or a short, depending on the column
                        // type. A short goes through its text form: 3 parses to 3, while 300 or -1
                        // fail byte.TryParse and store 0. Any other runtime type leaves the queue
                        // at 0.
                        var valueQueue = reader.GetValue(index);
                        if (valueQueue is byte byt)
                        {
                            row.Claim.ClaimQueue = byt;
                        }
                        else if (valueQueue is short sht)
                        {
                            byte.TryParse(sht.ToString(), out byte bt);
                            row.Claim.ClaimQueue = bt;
                        }
                        break;
                    case "cr_part":
                        // The part value gets the same byte or short handling as the queue above.
                        var valuePart = reader.GetValue(index);
                        if (valuePart is byte bytePart)
                        {
                            row.Claim.ClaimPart = bytePart;
                        }
                        else if (valuePart is short shtPart)
                        {
                            byte.TryParse(shtPart.ToString(), out byte bytePart1);
                            row.Claim.ClaimPart = bytePart1;
                        }
                        break;
                    case "cc_claim_id":
                        row.Claim.ClaimId = reader.GetGuid(index);
                        break;
                    case "cc_claim_ref_id":
                        row.Claim.ClaimRefId = reader.GetGuid(index);
                        break;
                    case "cc_claim_group_id":
                        row.Claim.ClaimGroupId = reader.GetGuid(index);
                        break;
                    case "cc_claim_sum": //5.3.0.1
                        row.Claim.ClaimSum = reader.GetDecimal(index);
                        break;
                    case "cc_receipt_date":
                        row.Claim.ClaimReceiptDate = reader.GetDateTime(index);
                        break;
                    case "cc_commitment":
                        row.Claim.ClaimCommitment = reader.GetString(index);
                        break;
                    // Update 4.0.1.17: краткую аннотация
                    case "cc_claim":
                        row.Claim.ClaimBasisOfOccurrence = reader.GetString(index);
                        break;

                    case "c_type_id":
                        row.Creditor.TypeId = reader.GetGuid(index);
                        break;
                    case "c_firstname":
                        row.Creditor.FirstName = reader.GetString(index);
                        break;
                    case "c_lastname":
                        row.Creditor.LastName = reader.GetString(index);
                        break;
                    case "c_middlename":
                        row.Creditor.MiddleName = reader.GetString(index);
                        break;
                    // This uses ContactInfo's own ShortName setter. If the value stays null or
                    // empty, reading ShortName falls back to LastName for non-physical contacts,
                    // or to Fio's initials form.
                    case "c_shortname":
                        row.Creditor.ShortName = reader.GetString(index);
                        break;
                    case "c_inn":
                        row.Creditor.INN = reader.GetString(index);
                        break;
                    case "c_ogrn":
                        row.Creditor.OGRN = reader.GetString(index);
                        break;
                    case "c_contact_id":
                        row.Creditor.ContactId = reader.GetGuid(index);
                        break;
                }
            }

            return row;
        }
    }
}
