/*
 * Builds an XML report of a debtor's current creditor claims for one managed procedure, validates
 * it against the current-claims schema and returns it as bytes. CreateXml runs CollectData first,
 * which loads the procedure row, then the debtor, then every confirmed registry entry with its
 * claims and repayments, and then passes the populated object to BuildXml for serialization and
 * validation. The repayment-confirmation dictionary is loaded once per procedure in GetCreditors
 * and handed down through GetClaims to GetClaimsHistories. Apart from the static logger, the class
 * keeps no state between calls.
 */
using log4net;
using OBVEVO.CaseBook.DatamartExport;
using OBVEVO.CaseBook.DatamartExport.Xml;
using OBVEVO.CaseBook.Exceptions;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using static OBVEVO.Common.StringUtils;
using static OBVEVO.Data.DBCommon;
using OBVEVO.DataExchange.DatamartExport.Xml;
using OBVEVO.DataExchange.Xml;

namespace OBVEVO.CaseBook.Xml
{
	public class CurrentClaimsInfoBuilder
	{
		/// <summary>
		/// Shared logger for the class, created once per type.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));

		/// <summary>
		/// Создаёт XML документ с текущим требованиями должника
		/// </summary>
		/// <param name="manprocId">Id процедуры</param>
		/// <returns>массив байтов "xml файла"</returns>
		public byte[] CreateXml(Guid manprocId)
		{
			// Schema and validation errors escape unchanged so the caller can report them;
			// anything else is wrapped with a generic message, keeping the original as the inner
			// exception.
			try
			{
				// Returns null when no procedure row exists for the id.
				var xmlData = CollectData(manprocId);

				MemoryStream ms = BuildXml(xmlData);

				// ToArray copies the whole buffer whatever the stream's current position is.
				return ms.ToArray();
			}
			catch (Exception ex)
			{
				// если валидация - перевлетаем!
				if (ex is XmlSchemaException || ex is XmlValidationResultException)
				{
					// A bare throw rethrows the original exception with its stack trace intact.
					throw;
				}
				throw new Exception($"Ошибка при формировании XML для текущих требований!", ex);
			}
		}


		/// <summary>
		/// Собирает данные для XML документа
		/// </summary>
		/// <param name="manprocId">Id процедуры</param>
		public Оперативно_рабочая_информация_о_текущих_требованиях CollectData(
		    Guid manprocId)
		{
		    // Only the first matching procedure row is used.
		    ManagerProcedureDS manProcDs = ManagerProcedureBO.GetByManProcId(manprocId);
		    if (manProcDs.ManagerProcedure.Count == 0)
		        return null;
		    // The procedure name is also written as the procedure type, and the debtor id drives
		    // the debtor lookup.
		    ManagerProcedureDS.ManagerProcedureRow manProRow = manProcDs.ManagerProcedure[0];

		    string type = manProRow.p_name;
		    Guid debtorId = manProRow.deptor_id;

		    // The schema number is fixed at "3", and the report date is taken from the local clock
		    // when the data is collected.
		    var data = new Оперативно_рабочая_информация_о_текущих_требованиях()
		    {
		        Схема = "3",
		        Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
		        Должник = GetDebtor(debtorId),
                Номер_судебного_дела = !manProRow.Isverdict_def_idNull() ? manProRow.verdict_def_id : null,
                Тип_процедуры = manProRow.p_name,
                Кредиторы = GetCreditors(manprocId)
		    };

            return data;
		}

        public Должник GetDebtor(Guid deptorId)
        {
            // If the debtor row is missing, an empty debtor object is returned instead of null.
            Должник debtor = new Должник();
            DeptorDS deptorDs = DataExchangeDeptorBO.GetById(deptorId);
            if (deptorDs.Deptor.Count > 0)
            {
                // A missing OGRN or INN becomes null here, while GetCreditorContact uses empty
                // strings for the same gaps.
                DeptorDS.DeptorRow deptorRow = deptorDs.Deptor[0];
                debtor = new Должник()
                {
                    Наименование = deptorRow.fullname,
                    ОГРН = !deptorRow.IsogrnNull() ? deptorRow.ogrn : null,
                    ИНН = !deptorRow.IsinnNull() ? deptorRow.inn : null
                };
            }
            return debtor;
        }
	    
        public Кредитор[] GetCreditors(Guid manprocId)
	    {
            // Keyed by contact id, so several registry entries for one contact merge into a single
            // creditor with all their claims.
            Dictionary<Guid, Кредитор> dictCreditors = new Dictionary<Guid, Кредитор>();
            CreditorRegistryDS creditorDs = GetCreditorRegistryDs(manprocId);

            // Maps outcome ids to their confirmed flag; GetClaimsHistories uses it to drop
            // unconfirmed repayments.
            Dictionary<Guid, bool> dictAccTransConfirms = AccountTransactionBO.GetIdsAndOutcomeIsConfirmedByManprocIdAndHistories(manprocId);

            foreach (CreditorRegistryDS.CreditorRegistryRow registryRow in creditorDs.CreditorRegistry)
	        {
                // Entries whose queue is outside the range between the two enum bounds are skipped
                // and contribute no claims.
                if (registryRow.queue < (int)CreditorRegistryQueueType.EleventhQueue ||
                    registryRow.queue > (int)CreditorRegistryQueueType.ThirdQueueWithoutRights)
                    continue;
                
                Кредитор кредиторInfo = null;
                if (!dictCreditors.ContainsKey(registryRow.contact_id))
                {
                    // A contact that is not found is not cached, so a later registry row for the
                    // same contact queries it again and is skipped again.
                    ContactDS cs = ContactBO.GetById(registryRow.contact_id);
                    if (cs.Contact.Count > 0)
                    {
                        кредиторInfo = GetCreditorContact(cs.Contact[0]);
                        // The creditor id is the contact id, not the registry row id.
                        кредиторInfo.ID_Кредитора = (Guid) registryRow.contact_id;
                        dictCreditors.Add(registryRow.contact_id, кредиторInfo);
                    }
                }
                else
                {
                    кредиторInfo = dictCreditors[registryRow.contact_id];
                }

                if (кредиторInfo == null)
                    continue;
                
                var claims = GetClaims(registryRow, dictAccTransConfirms);

                // The claim array is rebuilt on each append because the XML model exposes a
                // fixed-size array.
                if (кредиторInfo.Требования != null)
                {
                    List<Требование> newclaims = кредиторInfo.Требования.ToList();
                    newclaims.AddRange(claims);
                    кредиторInfo.Требования = newclaims.ToArray();
                }
                else 
                {
                    кредиторInfo.Требования = claims.ToArray();
                }
	        }

            // Creditors whose registry entries yielded no claims are dropped; every cached
            // creditor has a non-null array by this point because an assignment always follows the
            // cache insert.
            Кредитор[] result = dictCreditors.Values.Where(t => t.Требования.Length > 0).ToArray();
            
            return result;
	    }

        private CreditorRegistryDS GetCreditorRegistryDs(Guid manprocId)
        {
            CreditorRegistryDS ds = new CreditorRegistryDS();

            // Loads every registry row of the procedure into the fresh dataset.
            CreditorRegistryBO.GetAllByManProcIdRTT(manprocId, ds);

            //отбрасываем неподтвержденные требования
            for (int i = ds.CreditorRegistry.Count - 1; i >= 0; i--)
            {
                CreditorRegistryDS.CreditorRegistryRow row = ds.CreditorRegistry[i];
                if (row.registry_id != row.root_id)
                {
                    ds.CreditorRegistry.RemoveCreditorRegistryRow(row);
                }
            } //-результат содержит только подтвержденные требования

            return ds;
        }

        /// <summary>
	    /// Получает данные кредитора в Кредитор
	    /// </summary>
        public Кредитор GetCreditorContact(ContactDS.ContactRow contactRow)
	    {
	        Кредитор creditorInfo = new Кредитор();
	        // The person or organization decision rests mainly on the INN length, with the contact
	        // type as a fallback.
	        bool isOrganization = IsOrganization(contactRow);
            if (isOrganization)
            {
                // Organization name falls back from short name to last name, then to an empty
                // string; missing OGRN and INN also become empty strings.
                creditorInfo.Организация = new Организация()
                {
                    Наименование = !contactRow.IsshortnameNull() ?
                        contactRow.shortname : !contactRow.IslastnameNull() ?
                        contactRow.lastname : String.Empty,
                    ОГРН = !contactRow.IsogrnNull() ?
                        contactRow.ogrn : String.Empty,
                    ИНН = !contactRow.IsinnNull() ?
                        contactRow.inn : String.Empty
                };
                string index = !contactRow.Ispost_indexNull() ? contactRow.post_index : String.Empty;
                string region = !contactRow.Isregion1Null() ? contactRow.region1 : String.Empty;
                string city = !contactRow.IscityNull() ? contactRow.city : String.Empty;
                string address = !contactRow.Isa_addressNull() ? contactRow.a_address : String.Empty;
                // Only organizations get a main address, built in short form from index, region,
                // city and street.
                creditorInfo.Адрес = Address(index, region, city, address, AddressForm.Short);
            }
            else
            {
                creditorInfo.Физическое_лицо = new Физическое_лицо()
                {
                    Имя = !contactRow.IsfirstnameNull() ?
                        contactRow.firstname : String.Empty,
                    Фамилия = !contactRow.IslastnameNull() ?
                        contactRow.lastname : String.Empty,
                    Отчество = !contactRow.IsmiddlenameNull() ?
                        contactRow.middlename : String.Empty
                };
            }
            // Every creditor gets a postal notification address from the second address set, with
            // missing parts as empty strings.
            string index2 = !contactRow.Ispost_index2Null() ? contactRow.post_index2 : String.Empty;
            string region2 = !contactRow.Isregion2Null() ? contactRow.region2 : String.Empty;
            string city2 = !contactRow.Iscity2Null() ? contactRow.city2 : String.Empty;
            string address2 = !contactRow.Isa_address2Null() ? contactRow.a_address2 : String.Empty;
            creditorInfo.Адрес_почтовых_уведомлений = Address(index2, region2, city2, address2, AddressForm.Short);

            // Bank details are emitted when the bank name, correspondent account or account number
            // is set, or when the unstructured requisites text is present; missing fields become
            // empty strings.
            if (!(contactRow.Isbank_nameNull() && contactRow.Isbank_korrschetNull() && contactRow.Isbank_licschetNull() && contactRow.Isbank_licschetNull()) || !contactRow.Isbank_requisitesNull())
            {
                creditorInfo.Банковские_реквизиты = new Банковские_реквизиты
                {
                    Банк = !contactRow.Isbank_nameNull() ? contactRow.bank_name : string.Empty,
                    Кор_счет = !contactRow.Isbank_korrschetNull() ? contactRow.bank_korrschet : string.Empty,
                    БИК = !contactRow.Isbank_bikNull() ? contactRow.bank_bik : string.Empty,
                    Номер_счета = !contactRow.Isbank_licschetNull() ? contactRow.bank_licschet : string.Empty,
                    Неструктурировано = !contactRow.Isbank_requisitesNull() ? contactRow.bank_requisites : string.Empty,
                };
	        }

            return creditorInfo;
	    }

	    private bool IsOrganization(ContactDS.ContactRow contactRow)
	    {
	        // With no INN, the contact type decides: the person type gives false, any other type
	        // gives true.
	        if (contactRow.IsinnNull() || string.IsNullOrEmpty(contactRow.inn))
	        {
	            if (contactRow.type_id == GetGuid(ContactType.Person))
	                return false;
	            else
	                return true;
	        }
	        else
	        {
	            // A 12-character INN always means a private person; every other non-empty INN,
	            // whatever its length or contact type, returns true. For example, a person-type
	            // contact with a 10-character INN is treated as an organization.
	            if (contactRow.inn.Length == 12)
	                return false;
	            else if (contactRow.type_id == GetGuid(ContactType.Person) && contactRow.inn.Length == 10)
	                return true;
	            else if (contactRow.type_id != GetGuid(ContactType.Person))
	                return true;
	            else //вообще-то теперь такого не должно быть..
	            {
	                return true;
	            }
	        }
	    }

        /// <summary>
	    /// Получает данные о кредиторе в Требование
	    /// </summary>
	    public List<Требование> GetClaims(CreditorRegistryDS.CreditorRegistryRow registryRow, Dictionary<Guid, bool> dictAccTransConfirms)
	    {
	        List<Требование> creditorClaims = new List<Требование>();
	        var creditorClaimDs = new CreditorRegistryDS();
	        // Loads the claim rows of this registry entry into a separate dataset, one XML claim
	        // per row.
	        CreditorClaimBO.GetListByRegistryID(registryRow.registry_id, false, creditorClaimDs, false);

	        foreach (CreditorRegistryDS.CreditorClaimRow claimRow in creditorClaimDs.CreditorClaim)
	        {
                // Dates are formatted as dd.MM.yyyy, with day and month padded to two digits. A
                // missing date becomes an empty string, while a missing amount, purpose or basis
                // becomes null and is left out of the serialized element.
                Требование claim = new Требование()
                {
                    Очередь = GetQueue(registryRow.queue),
                    Дата_возникновения = !claimRow.Isclaim_dateNull() ?
                        claimRow.claim_date.ToString("dd.MM.yyyy") : String.Empty,
                    Размер = !claimRow.Isclaim_sumNull() ?
                        claimRow.claim_sum.ToString() : null,
                    Назначение = !claimRow.IscommitmentNull() ?
                        claimRow.commitment : null,
                    Основание = !claimRow.IsclaimNull() ?
                        claimRow.claim : null,
                    Погашения = GetClaimsHistories(claimRow, dictAccTransConfirms)
                };
	            creditorClaims.Add(claim);
	        }
            return creditorClaims;
	    }

	    /// <summary>
	    /// Преобразует очередь требования в номер для XML
	    /// </summary>
	    private string GetQueue(int queue)
	    {
	        // Registry queue codes 11 to 15 map to XML queues "1" to "5". For example, 13 gives
	        // "3", and any other code, such as 16, falls back to "1".
	        switch (queue)
	        {
	            case 11:
	                return "1";
	            case 12:
	                return "2";
	            case 13:
	                return "3";
	            case 14:
	                return "4";
	            case 15:
	                return "5";
	            default:
	                return "1";
	        }
	    }

	    /// <summary>
	    /// Получает данные о погашении в ИсторияПогашения
	    /// </summary>
	    public Погашение[] GetClaimsHistories(CreditorRegistryDS.CreditorClaimRow claimRow, Dictionary<Guid, bool> dictAccTransConfirms)
	    {
	        List<Погашение> creditorClaimHistories = new List<Погашение>();
	        // Only root history records for the claim are read.
	        CreditorRegistryDS creditorClaimDs = CreditorClaimHistoryBO.GetRootClaimHistoriesByClaimId(claimRow.claim_id);
	        foreach (CreditorRegistryDS.CreditorClaimHistoryRow historyRow in creditorClaimDs.CreditorClaimHistory)
	        {
	            // A repayment is skipped only when its outcome id is in the dictionary and marked
	            // unconfirmed; repayments with no outcome id, or with an id absent from the
	            // dictionary, are kept.
	            if (!historyRow.Isoutcome_idNull())
	            {
	                //если не подтверждено - то данные о нем не выгружаем
	                if (dictAccTransConfirms.ContainsKey(historyRow.outcome_id))
	                {
	                    if (!dictAccTransConfirms[historyRow.outcome_id])
	                        continue;
	                }
	            }
	            // The paid amount is written without a null check, unlike the date and comment.
	            Погашение claimHistory = new Погашение()
	            {
	                Дата = !historyRow.Isdate_paidNull() ?
	                    historyRow.date_paid.ToString("dd.MM.yyyy") : String.Empty,
	                Сумма = historyRow.sum_paid.ToString(),
	                Реквизиты = !historyRow.IscommentNull() ?
	                    historyRow.comment : null
	            };
	            creditorClaimHistories.Add(claimHistory);
	        }
            return creditorClaimHistories.ToArray();
	    }

        /// <summary>
        /// Преобразует XML объект Декларация в поток. переделано для тестов
        /// </summary>
        public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_текущих_требованиях data)
        {
            // Writes UTF-8 without a byte order mark, with an XML declaration, indentation and LF
            // line endings.
            var settings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new UTF8Encoding(false)
            };
            var serializer = new XmlSerializer(data.GetType());
            var stream = new MemoryStream();
            // Disposing the writer flushes it, so the stream holds the complete document before it
            // is rewound.
            using (var writer = XmlWriter.Create(stream, settings))
            {
                serializer.Serialize(writer, data);
            }

            //Валидация xml
            stream.Position = 0;
            Validate(stream, data);
            // Rewinds again so the caller can read the stream from the beginning after validation
            // has consumed it.
            stream.Position = 0;

            return stream;
        }
        
        private static void Validate(Stream stream, Оперативно_рабочая_информация_о_текущих_требованиях data)
        {
            // Validates against the current-claims type; the data argument is not used.
            var validator = new OperatingInfoXmlValidator();
            validator.Validate(stream, DatamartXmlTypes.CurrentClaims);
        }
    }
}
