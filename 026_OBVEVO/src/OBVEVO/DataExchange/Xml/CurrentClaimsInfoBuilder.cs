/*
 * Builds a UTF-8 XML document of the current (post-petition) creditor claims for one manager
 * procedure and returns it as a byte array. CreateXml drives the flow: CollectData reads the
 * procedure row and fills the debtor and creditor sections, then BuildXml serializes the result
 * and validates it. GetCreditors loads root registry entries in the accepted queues and resolves
 * each contact once. Claims from every registry row of the same contact are merged into one
 * Кредитор, and each claim carries its repayments. Repayments whose outcome transaction is mapped
 * to false in a lookup loaded once per call are dropped.
 */
using OBVEVO.DataExchange.DatamartExport.Xml;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DataExchange.DatamartExport;
using OBVEVO.DataExchange.Exceptions;

namespace OBVEVO.DataExchange.Xml
{
    public class CurrentClaimsInfoBuilder
    {
        private static readonly log4net.ILog _log = log4net.LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));

        /// <summary>
        /// Returns the bytes of the validated XML. XmlSchemaException and
        /// XmlValidationResultException propagate unchanged. Any other failure is wrapped in a new
        /// Exception with the original as InnerException.
        /// </summary>
        public Byte[] CreateXml(Guid manprocId)
        {
            try
            {
                var oirAboutCurrentClaimsData = CollectData(manprocId);
                MemoryStream ms = BuildXml(oirAboutCurrentClaimsData);
                Byte[] data = ms.ToArray();

                return data;
            }
            catch (Exception ex)
            {
                // A bare throw keeps the original stack trace, so callers can tell a schema or
                // validation failure from a data-gathering one by its type.
                if (ex is XmlSchemaException ||
                    ex is XmlValidationResultException)
                {
                    throw;
                }

                throw new Exception(String.Format("Ошибка при формировании XML для текущих требований!"), ex);
            }
        }

        /// <summary>
        /// Returns null when no ManagerProcedure row exists for the id. If the query returns
        /// several rows, only the first is used.
        /// </summary>
        public Оперативно_рабочая_информация_о_текущих_требованиях CollectData(Guid manprocId)
        {
            var manProcDs = ManagerProcedureBO.GetByManProcId(manprocId);

            if (manProcDs.ManagerProcedure.Count == 0)
                return null;

            var manProcRow = manProcDs.ManagerProcedure[0];

            string procedureName = manProcRow.p_name;
            Guid debtorId = manProcRow.deptor_id;

            // The report date is taken from DateTime.Now at collection time, not from any date
            // stored on the procedure. A null verdict_def_id leaves Номер_судебного_дела null.
            Оперативно_рабочая_информация_о_текущих_требованиях result = new Оперативно_рабочая_информация_о_текущих_требованиях
            {
                Схема = "3",
                Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
                Должник = GetDebtor(debtorId),
                Номер_судебного_дела = !manProcRow.Isverdict_def_idNull() ? manProcRow.verdict_def_id : null,
                Тип_процедуры = manProcRow.p_name,
                Кредиторы = GetCreditors(manprocId)
            };

            return result;
        }

        /// <summary>
        /// Starts from an empty Должник, so an unknown debtor id still yields an object, with all
        /// fields null, rather than null. ОГРН and ИНН stay null when their columns are null.
        /// </summary>
        public Должник GetDebtor(Guid deptorId)
        {
            Должник debtor = new Должник();
            var da = DataExchangeDeptorBO.GetById(deptorId);

            if (da.Deptor.Count > 0)
            {
                var d = da.Deptor[0];
                debtor = new Должник
                {
                    Наименование = d.fullname,
                    ОГРН = !d.IsogrnNull() ? d.ogrn : null,
                    ИНН = !d.IsinnNull() ? d.inn : null
                };
            }

            return debtor;
        }

        /// <summary>
        /// Get distinct creditors with its claims
        /// </summary>
        /// <param name="manprocId">Deptor manager procedure id</param>
        /// <returns></returns>
        public Кредитор[] GetCreditors(Guid manprocId)
        {
            // Holds only root registry rows, so one claim is not read through several derived
            // registry rows.
            var crAll = GetRootCreditorRegistry(manprocId);
            // Keyed by contact_id, so each contact becomes exactly one Кредитор however many
            // registry rows point to it.
            var crList = new Dictionary<Guid, Кредитор>();
            // Loaded once here and passed down through GetClaims to GetClaimsHistories, instead of
            // being queried per claim.
            var dictAccTransConfirms = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(manprocId);
            
            foreach (var registryRow in crAll.CreditorRegistry)
            {
                // только очереди с 11 по 15
                if (registryRow.queue < (int)DBCommon.CreditorRegistryQueueType.EleventhQueue ||
                    registryRow.queue > (int)DBCommon.CreditorRegistryQueueType.ThirdQueueWithoutRights)
                    continue;

                Кредитор cr = null;
                List<Требование> claims;

                // The contact is fetched only the first time its id is seen. If the contact row is
                // missing, nothing is cached, so later registry rows for the same id query it
                // again and are skipped again.
                if (!crList.ContainsKey(registryRow.contact_id))
                {
                    var crDs = ContactBO.GetById(registryRow.contact_id);
                    if (crDs.Contact.Count > 0)
                    {
                        cr = GetCreditorContact(crDs.Contact[0]);
                        cr.ID_Кредитора = registryRow.contact_id;
                        crList.Add(registryRow.contact_id, cr);
                    }
                }
                else
                {
                    cr = crList[registryRow.contact_id];
                }

                if (cr == null)
                    continue;

                // Claims are appended across registry rows. For example, a contact with one root
                // row yielding 2 claims and another yielding 3 ends with 5 Требования.
                claims = GetClaims(registryRow, dictAccTransConfirms);
                if (cr.Требования != null)
                {
                    List<Требование> t = cr.Требования.ToList();
                    t.AddRange(claims);
                    cr.Требования = t.ToArray();
                }
                else
                {
                    cr.Требования = claims.ToArray();
                }
            }

            // Creditors whose combined claim list is empty are left out of the output.
            return crList.Values.Where(x => x.Требования.Length > 0).ToArray();
        }

        /// <summary>
        /// Fills a dataset with every registry row of the procedure, then keeps only rows whose
        /// registry_id equals their root_id.
        /// </summary>
        private CreditorRegistryDS GetRootCreditorRegistry(Guid manProcId)
        {
            CreditorRegistryDS allData = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllByManProcIdRTT(manProcId, allData);

            // The loop walks backwards so that removing a row does not shift the rows still to be
            // visited.
            for (int i = allData.CreditorRegistry.Count - 1; i >= 0; i--)
            {
                CreditorRegistryDS.CreditorRegistryRow row = allData.CreditorRegistry[i];

                if (row.registry_id == row.root_id)
                    continue;

                allData.CreditorRegistry.RemoveCreditorRegistryRow(row);
            }

            return allData;
        }

        /// <summary>
        /// Maps a contact row to a Кредитор as either an Организация or a Физическое_лицо, as
        /// decided by IsOrganization. For an organization, the name falls back from shortname to
        /// lastname and then to an empty string. Only organizations get Адрес, which is built from
        /// the first address columns.
        /// </summary>
        public Кредитор GetCreditorContact(ContactDS.ContactRow contactRow)
        {
            Кредитор creditor = new Кредитор();

            bool organization = IsOrganization(contactRow);

            if (organization)
            {
                creditor.Организация = new Организация()
                {
                    Наименование = !contactRow.IsshortnameNull() ?
                        contactRow.shortname : !contactRow.IslastnameNull() ?
                        contactRow.lastname : string.Empty,
                    ОГРН = !contactRow.IsogrnNull() ? contactRow.ogrn : string.Empty,
                    ИНН = !contactRow.IsinnNull() ? contactRow.inn : string.Empty
                };

                // A null column becomes an empty string, so StringUtils.Address always receives
                // four non-null parts.
                string post_index = !contactRow.Ispost_indexNull() ? contactRow.post_index : string.Empty;
                string region_index = !contactRow.Isregion1Null() ? contactRow.region1 : string.Empty;
                string city_index = !contactRow.IscityNull() ? contactRow.city : string.Empty;
                string street_index = !contactRow.Isa_addressNull() ? contactRow.a_address : string.Empty;

                // Только для юр лиц
                creditor.Адрес = StringUtils.Address(post_index, region_index, city_index, street_index, StringUtils.AddressForm.Simple);
            }
            else
            {
                creditor.Физическое_лицо = new Физическое_лицо()
                {
                    Имя = !contactRow.IsfirstnameNull() ? contactRow.firstname : string.Empty,
                    Фамилия = !contactRow.IslastnameNull() ? contactRow.lastname : string.Empty,
                    Отчество = !contactRow.IsmiddlenameNull() ? contactRow.middlename : string.Empty
                };
            }

            // The postal-notification address comes from the second address columns and is set for
            // both organizations and individuals.
            string post_index2 = !contactRow.Ispost_index2Null() ? contactRow.post_index2 : string.Empty;
            string region_index2 = !contactRow.Isregion2Null() ? contactRow.region2 : string.Empty;
            string city_index2 = !contactRow.Iscity2Null() ? contactRow.city2 : string.Empty;
            string street_index2 = !contactRow.Isa_address2Null() ? contactRow.a_address2 : string.Empty;

            creditor.Адрес_почтовых_уведомлений = StringUtils.Address(post_index2, region_index2, city_index2, street_index2, StringUtils.AddressForm.Simple);

            // Банковские_реквизиты is created as soon as any one of the five bank columns is
            // non-null. The columns that are null inside it then become empty strings. For
            // example, only bank_bik set gives an element with БИК filled and the other four
            // empty.
            if (contactRow.Isbank_nameNull() &&
                contactRow.Isbank_korrschetNull() &&
                contactRow.Isbank_licschetNull() &&
                contactRow.Isbank_bikNull() &&
                contactRow.Isbank_requisitesNull()
                )
            {
                // Если все пустые, то не формируем тег
            }
            else
            {
                creditor.Банковские_реквизиты = new Банковские_реквизиты()
                {
                    Банк = !contactRow.Isbank_nameNull() ? contactRow.bank_name : string.Empty,
                    Кор_счет = !contactRow.Isbank_korrschetNull() ? contactRow.bank_korrschet : string.Empty,
                    БИК = !contactRow.Isbank_bikNull() ? contactRow.bank_bik : string.Empty,
                    Номер_счета = !contactRow.Isbank_licschetNull() ? contactRow.bank_licschet : string.Empty,
                    Неструктурировано = !contactRow.Isbank_requisitesNull() ? contactRow.bank_requisites : string.Empty
                };
            }

            return creditor;
        }

        /// <summary>
        /// Если ИНН из 12 цифр - выводится как физ лицо, иначе - как организация.
        /// Без ИНН как организация выводится контакт, тип которого не организация
        /// </summary>
        /// <param name="contactRow"></param>
        /// <returns></returns>
        private bool IsOrganization(ContactDS.ContactRow contactRow)
        {
            // Worked cases: a 12-character INN gives false whatever the contact type. A
            // 10-character INN on a Company contact gives true. No INN on a Company contact gives
            // false. No INN on any other type gives true. Every other INN length gives true.
            if (contactRow.IsinnNull() || string.IsNullOrEmpty(contactRow.inn))
            { // нет ИНН
                if (contactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Company))
                    return false;
                else
                    return true;
            }
            else
            {
                if (contactRow.inn.Length == 12)
                { // ИНН физ лица
                    return false;
                }
                else if (contactRow.type_id == DBCommon.GetGuid(DBCommon.ContactType.Company) && contactRow.inn.Length == 10)
                    return true;
                else if (contactRow.type_id != DBCommon.GetGuid(DBCommon.ContactType.Company))
                    return true;
                else
                {
                    return true;
                }
            }
        }

        /// <summary>
        /// Gets claims by registry entity
        /// </summary>
        /// <param name="registryRow"></param>
        /// <returns></returns>
        public List<Требование> GetClaims(CreditorRegistryDS.CreditorRegistryRow registryRow, Dictionary<Guid, bool> dictAccTransConfirms)
        {
            // Builds one Требование for each claim row of the registry entry. Every claim from the
            // same row gets the same Очередь, derived from registryRow.queue.
            var claims = new List<Требование>();
            var allClaimData = new CreditorRegistryDS();

            CreditorClaimBO.GetListByRegistryID(registryRow.registry_id, false, allClaimData, false, false, new DateTime(), sumInHoldIsPending: false);

            foreach (var claimRow in allClaimData.CreditorClaim)
            {
                // A null claim_date becomes an empty string. A null claim_sum, commitment or claim
                // becomes null.
                var claim = new Требование
                {
                    Очередь = GetQueueAsString(registryRow.queue),
                    Дата_возникновения = !claimRow.Isclaim_dateNull() ? claimRow.claim_date.ToString("dd.MM.yyyy") : string.Empty,
                    Размер = !claimRow.Isclaim_sumNull() ? claimRow.claim_sum.ToString() : null,
                    Назначение = !claimRow.IscommitmentNull() ? claimRow.commitment : null,
                    Основание = !claimRow.IsclaimNull() ? claimRow.claim : null,
                    Погашения = GetClaimsHistories(claimRow, dictAccTransConfirms)
                };

                claims.Add(claim);
            }

            return claims;
        }

        /// <summary>
        /// Maps the registry queue enum to a code from "1" to "5". For example, ThirteenthQueue
        /// gives "4".
        /// </summary>
        private string GetQueueAsString(int queue)
        {
            switch (queue)
            {
                case (int)DBCommon.CreditorRegistryQueueType.EleventhQueue:
                    return "1";

                case (int)DBCommon.CreditorRegistryQueueType.EleventhProlongQueue:
                    return "2";

                case (int)DBCommon.CreditorRegistryQueueType.TwelfthQueue:
                    return "3";

                case (int)DBCommon.CreditorRegistryQueueType.ThirteenthQueue:
                    return "4";

                case (int)DBCommon.CreditorRegistryQueueType.ThirdQueueWithoutRights:
                    return "5";

                // Any queue value not listed falls back to "1", the same code as EleventhQueue.
                default:
                    return "1";
            }
        }

        /// <summary>
        /// Get array of Погашение
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Погашение[] GetClaimsHistories(CreditorRegistryDS.CreditorClaimRow claimRow, Dictionary<Guid, bool> dictAccTransConfirms)
        {
            var claimHistories = new List<Погашение>();

            var data = CreditorClaimHistoryBO.GetRootClaimHistoriesByClaimId(claimRow.claim_id);

            foreach (var claimHistoriesRow in data.CreditorClaimHistory)
            {
                // A row is dropped only when its outcome_id is present in the lookup and mapped to
                // false. Rows with a null outcome_id, or an id missing from the lookup, are kept.
                if (!claimHistoriesRow.Isoutcome_idNull())
                {
                    if (dictAccTransConfirms.ContainsKey(claimHistoriesRow.outcome_id))
                    {
                        if(!dictAccTransConfirms[claimHistoriesRow.outcome_id])
                        {
                            continue;
                        }
                    }
                }
                // Сумма is read without a null check, unlike the date and comment. Dates use the
                // dd.MM.yyyy format.
                var ch = new Погашение
                {
                    Дата = !claimHistoriesRow.Isdate_paidNull() ? claimHistoriesRow.date_paid.ToString("dd.MM.yyyy") : string.Empty,
                    Сумма = claimHistoriesRow.sum_paid.ToString(),
                    Реквизиты = !claimHistoriesRow.IscommentNull() ? claimHistoriesRow.comment : null
                };

                claimHistories.Add(ch);
            }

            return claimHistories.ToArray();
        }

        /// <summary>
        /// Create текущие требования stream
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_текущих_требованиях data)
        {
            // UTF8Encoding(false) writes no byte-order mark, and OmitXmlDeclaration = false keeps
            // the XML declaration. Lines end with "\n" only.
            XmlWriterSettings xmlWriterSettings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false),
            };

            var serializer = new System.Xml.Serialization.XmlSerializer(data.GetType());
            var ms = new MemoryStream();

            // Disposing the writer flushes the serialized output into ms. CloseOutput is left at
            // its default of false, so the memory stream stays open for validation.
            using (XmlWriter writer = XmlWriter.Create(ms, xmlWriterSettings))
            {
                serializer.Serialize(writer, data);
            }

            // The validator reads from the current position, so the stream must be rewound after
            // writing.
            ms.Position = 0;

            Validate(ms, data);

            // Rewound again after validation, so the caller's ToArray or read sees the whole
            // document from the start.
            ms.Position = 0;

            return ms;
        }

        /// <summary>
        /// Checks the stream against the CurrentClaims datamart type. Failures surface as
        /// exceptions from OperatingInfoXmlValidator, which CreateXml lets through unwrapped when
        /// they are schema or validation types.
        /// </summary>
        private static void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_текущих_требованиях signerReport)
        {
            OperatingInfoXmlValidator validator = new OperatingInfoXmlValidator();
            validator.Validate(xmlStream, DatamartXmlTypes.CurrentClaims);
        }
    }
}
