using System;
using System.Collections.Generic;
using System.Data;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Efrsb.CreditorSelectForEfsrb
{
    /// <summary>
    /// Сведения о кредиторе из ЕФРСБ
    /// </summary>
    public class CreditorSelectForEfrsbInfo
    {
        /// <summary>
        /// Информация о контакте из карточки кредитора
        /// </summary>
        private ContactInfo _creditor = new ContactInfo();

        private Guid _creditorManProcId;

        private Guid _registryId;

        /// <summary>
        /// ID карточки Регистра в РКУ
        /// </summary>
        public Guid ManagerProcedureId
        {
            get => _creditorManProcId; 
            set => _creditorManProcId = value;
        }

        /// <summary>
        /// ID реестра
        /// </summary>
        public Guid RegistryId
        {
            get => _registryId; 
            set => _registryId = value;
        }

        /// <summary>
        /// Информация о требовании кредитора
        /// </summary>
        private CreditorClaimInfo _claim = new CreditorClaimInfo();

        /// <summary>
        /// Информация о контакте из карточки кредитора
        /// </summary>
        public ContactInfo Creditor 
        { 
            get => _creditor; 
            set => _creditor = value; 
        }

        /// <summary>
        /// Информация о требовании кредитора
        /// </summary>
        public CreditorClaimInfo Claim 
        { 
            get => _claim; 
            set => _claim = value; 
        }

        /// <summary>
        /// Получить коллекцию сведений о кредиторах из ЕФРСБ
        /// </summary>
        /// <param name="reader">Ридер данных</param>
        /// <returns></returns>
        public static List<CreditorSelectForEfrsbInfo> GetItems(IDataReader reader)
        {
            // Reads the reader to its end, so it cannot be reused for another pass. An empty
            // result gives an empty list, never null.
            var items = new List<CreditorSelectForEfrsbInfo>();
            while (reader.Read())
            {
                items.Add(ParseItem(reader));
            }
            return items;
        }

        /// <summary>
        /// Получить узкую карточку кредитора
        /// </summary>
        /// <param name="reader">Ридер данных</param>
        /// <returns></returns>
        public static CreditorSelectForEfrsbInfo ParseItem(IDataReader reader)
        {
            // Creditor and Claim start as new objects, so the nested assignments below never hit a
            // null reference.
            var item = new CreditorSelectForEfrsbInfo();

            // Columns are matched by name, so their order is free. Unknown columns are ignored,
            // and a missing column leaves its default value.
            for (int i = 0; i < reader.FieldCount; i++)
            {
                // NULL columns are skipped, so their properties keep Guid.Empty, 0 or null.
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "cr_manproc_id": // ID карточки Регистра в РКУ
                            item.ManagerProcedureId = reader.GetGuid(i);
                            break;
                        case "cr_registry_id": // ID Регистра кредиторов
                            item.RegistryId = reader.GetGuid(i);
                            break;
                        case "cr_queue": // Очередь реестра
                            // The queue column can arrive as byte or short depending on its
                            // database type. Any other type is ignored and the queue stays 0.
                            var val1 = reader.GetValue(i);
                            if (val1 is byte temp1)
                            {
                                item.Claim.ClaimQueue = temp1;
                            }
                            else if (val1 is short temp2)
                            {
                                // A short outside 0..255 fails TryParse, which leaves parsed1 at
                                // 0. For example, 300 or -1 is stored as queue 0.
                                byte.TryParse(temp2.ToString(), out var parsed1);
                                item.Claim.ClaimQueue = parsed1;
                            }
                            break;
                        case "cr_part": // Очередь в группе
                            var val2 = reader.GetValue(i);
                            if (val2 is byte temp4)
                            {
                                item.Claim.ClaimPart = temp4;
                            }
                            else if (val2 is short temp3)
                            {
                                // Same rule as for the queue: a value outside 0..255 is stored as
                                // 0.
                                byte.TryParse(temp3.ToString(), out var parsed2);
                                item.Claim.ClaimPart = parsed2;
                            }
                            break;
                        case "cc_claim_id": // ID требования
                            item.Claim.ClaimId = reader.GetGuid(i);
                            break;
                        case "cc_claim_ref_id": // ID ссылки на требование
                            item.Claim.ClaimRefId = reader.GetGuid(i);
                            break;
                        case "cc_claim_group_id": // ID группы требования
                            item.Claim.ClaimGroupId = reader.GetGuid(i);
                            break;
                        case "cc_claim_sum": // Сумма основного долга
                            item.Claim.ClaimSum = reader.GetDecimal(i);
                            break;
                        case "cc_receipt_date": // Дата регистрации требования / Дата отправки требования
                            item.Claim.ClaimReceiptDate = reader.GetDateTime(i);
                            break;
                        case "cc_commitment": // Информация, подтверждающая требование
                            item.Claim.ClaimCommitment = reader.GetString(i);
                            break;
                        case "cc_claim": // Основание возникновения
                            item.Claim.ClaimBasisOfOccurrence = reader.GetString(i);
                            break;
                        // Контактная информация
                        case "c_type_id": // ID типа контакта
                            // TypeId decides IsPhysical, which in turn picks the name format that
                            // ShortName and FullName return.
                            item.Creditor.TypeId = reader.GetGuid(i);
                            break;
                        case "c_firstname": // Имя контакта
                            item.Creditor.FirstName = reader.GetString(i);
                            break;
                        case "c_lastname": // Фамилия контакта
                            item.Creditor.LastName = reader.GetString(i);
                            break;
                        case "c_middlename": // Отчество контакта
                            item.Creditor.MiddleName = reader.GetString(i);
                            break;
                        case "c_shortname": // Краткое наименование контакта
                            // A non-empty short name from the database overrides the computed
                            // name.
                            item.Creditor.ShortName = reader.GetString(i);
                            break;
                        case "c_inn": // ИНН контакта
                            item.Creditor.INN = reader.GetString(i);
                            break;
                        case "c_ogrn": // ОГРН контакта
                            item.Creditor.OGRN = reader.GetString(i);
                            break;
                        case "c_contact_id": // ID контакта
                            item.Creditor.ContactId = reader.GetGuid(i);
                            break;
                    }
                }
            }
            return item;
        }
    }
}
