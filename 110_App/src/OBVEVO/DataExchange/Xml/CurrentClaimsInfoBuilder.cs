/*
 * Builds an XML report of current creditor claims for one procedure and returns it as bytes.
 * CreateXml first calls CollectData, which reads the procedure row, the debtor through GetDebtor
 * and the creditors through GetCreditors. GetCreditors fetches each creditor's contact with
 * GetCreditorContact and their claims with GetClaims, and each claim takes its repayments from
 * GetClaimsHistories. BuildXml then serializes the object graph into memory and checks it with the
 * operating-info validator before the bytes are handed back. Schema and validation errors reach
 * the caller unchanged, and any other failure is wrapped in a single generic exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Xml;
using AmaCore;
using App.CreditorDemands;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using OBVEVO.DataExchange.DatamartExport.Xml;
using XmlException = System.Xml.Schema.XmlSchemaException;

namespace OBVEVO.DataExchange.Xml
{
    /// <summary>
    /// Формирование справки о текущих требованиях кредиторов (Оперативно-рабочая информация о текущих требованиях кредиторов)
    /// </summary>
    public class CurrentClaimsInfoBuilder
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(CurrentClaimsInfoBuilder));
        /// <summary>
        /// ToArray copies the whole buffer whatever the stream position is, so the result is the
        /// complete validated document.
        /// </summary>
        public byte[] CreateXml(Guid manprocId)
        {
            try
            {
                Оперативно_рабочая_информация_о_текущих_требованиях data = CollectData(manprocId);
                MemoryStream savedStream = BuildXml(data);
                return savedStream.ToArray();
            }
            catch (Exception ex)
            {
                // Schema and validation exceptions are rethrown with their original stack, so
                // callers can still tell them apart; every other exception is wrapped, with the
                // cause kept as the inner exception.
                if (ex is XmlException) throw;
                if (ex is ValidationException) throw;

                throw new Exception(String.Format("Ошибка при формировании XML для текущих требований!"), ex);
            }
        }

        /// <summary>
        /// Returns null when the procedure has no common row; otherwise every field below is filled
        /// from the first row.
        /// </summary>
        public Оперативно_рабочая_информация_о_текущих_требованиях CollectData(Guid manprocId)
        {
            var manprocData = ProcedureService.LoadByIdentifier(manprocId);

            // Without this guard, indexing row 0 below would throw for an unknown procedure.
            if (manprocData.esbManProcCommon.Count == 0)
                return null;

            var manprocRow = manprocData.esbManProcCommon[0];
            var idДолжника = manprocRow.IDdebtor;

            // The schema number is fixed at "3", and the report date is taken from the local clock
            // at the moment of building, not from the procedure data.
            var данные = new Оперативно_рабочая_информация_о_текущих_требованиях
            {
               Схема = "3",
               Информация_на_дату = XMLModelDateHelper.GetDateString(DateTime.Now),
               Должник = GetDebtor(idДолжника),
               Номер_судебного_дела = manprocRow.IsNumerlegalcaseNull() ? null : manprocRow.Numerlegalcase,
               Тип_процедуры = manprocRow.Type,
               Кредиторы = GetCreditors(manprocId)
            };

            return данные;
	    }

        /// <summary>
        /// When no debtor row exists, an empty Должник with all fields null is returned, so the
        /// caller always gets a non-null debtor.
        /// </summary>
        public Должник GetDebtor(Guid deptorId)
        {
            Должник должник = new Должник();
             
            var debtorRow = PersonRecordLoader.LoadByGuid(deptorId);

            if (debtorRow.esbDebtor.Count > 0)
            {
                var debtorMainRow = debtorRow.esbDebtor[0];
                должник = new Должник
                {
                    Наименование = debtorMainRow.FullName,
                    ОГРН = debtorMainRow.IsDebtorogrnNull() ? null : debtorMainRow.Debtorogrn,
                    ИНН = debtorMainRow.IsDebtorinnNull() ? null : debtorMainRow.Debtorinn,
                };
                
            }

            return должник;
        }
        
        /// <summary>
        /// Each registry row whose queue is 11–15 adds its claims to one Кредитор per counterparty
        /// Guid. For example, two rows for the same counterparty with 2 and 3 claims give one
        /// creditor with 5 claims, and creditors left with no claims are dropped at the end.
        /// </summary>
        public Кредитор[] GetCreditors(Guid manprocId)
        {
            var creditorRegistry = GetCreditorRegistryByManProcId(manprocId);
            var dictContacts = new Dictionary<Guid, Кредитор>();
            // This map of repayment flags is only passed on to GetClaimsHistories, where it
            // decides which repayments are included.
            var accTransConfirms = AccountRepository2.LoadFlags(manprocId);

            // The registry has already been pruned by GetCreditorRegistryByManProcId, so only rows
            // whose RegistryID equals SessionId are seen here.
            for (int i = 0; i < creditorRegistry.esbRegistry.Count; i++)
            {
                var регистровоеЗаписьКредитора = creditorRegistry.esbRegistry[i];

                // Отбор записей с кредиторами, которые по очередям соответствуют требованиям
                if (регистровоеЗаписьКредитора.Queue < 11 || регистровоеЗаписьКредитора.Queue > 15)
                    continue;
                
                Кредитор creditorContact = null;
                // Each counterparty's contact is loaded once and cached; later rows for the same
                // counterparty reuse the cached creditor.
                if (!dictContacts.ContainsKey(регистровоеЗаписьКредитора.Counterparty))
                {
                    var creditorContactRow = AddressRepository.LoadByKey(регистровоеЗаписьКредитора.Counterparty, null, null);
                    // When the counterparty row is missing, creditorContact stays null and the
                    // registry row is skipped below.
                    if (creditorContactRow.esbInstructCounterparty.Rows.Count > 0)
                    {
                        // Only the first contact row is used, even if the load returns several.
                        creditorContact = GetCreditorContact(creditorContactRow.esbInstructCounterparty[0]);
                        
                        // Идентификатор нужен для последующих сведений о погашении, они идут от конкурисного управляющего
                        creditorContact.ID_Кредитора = регистровоеЗаписьКредитора.Counterparty;
                        dictContacts.Add(регистровоеЗаписьКредитора.Counterparty, creditorContact);
                    }
                }
                else
                {
                    creditorContact = dictContacts[регистровоеЗаписьКредитора.Counterparty];
                }
                
                // A counterparty with no contact row is never put into the cache, so every later
                // registry row for it loads it again and is skipped again.
                if (creditorContact == null)
                    continue;

                var claims = GetClaims(регистровоеЗаписьКредитора, accTransConfirms);
                // Требования is an array, so new claims are appended by copying it into a list and
                // back; the first batch simply becomes the array.
                if (creditorContact.Требования != null)
                {
                    var claimList = creditorContact.Требования.ToList();
                    claimList.AddRange(claims);
                    creditorContact.Требования = claimList.ToArray();
                }
                else
                {
                    creditorContact.Требования = claims.ToArray();
                }
            }

            // Кредиторов без требований выкинуть
            return dictContacts.Values.Where(cr => cr.Требования.Length != 0).ToArray();
        }

        /// <summary>
        /// Выборка записей реестра на основании идентификатора ПУ. Только с учетом Итоговой записи о реестре.
        /// </summary>
        private CreditorRegistryDataSet GetCreditorRegistryByManProcId(Guid manProcId)
        {
            // Получение записей реестра, за исключением записей со статусом ИТОГОВАЯ ТЕКУЩИЕ
            var creditorRegistry = new CreditorRegistryDataSet();
            // Loads every registry row keyed by the procedure, before the filter below.
            DataSetLoader2.LoadDataSetByKey(manProcId, creditorRegistry);

            // The loop runs backwards so that removing a row does not shift the indexes of rows
            // not yet visited.
            for (int i = creditorRegistry.esbRegistry.Rows.Count - 1; i >= 0; i--)
            {
                CreditorRegistryDataSet.CreditorRow prevRow = creditorRegistry.esbRegistry[i];
                    // Удалить строку ИТОГОВАЯ ТЕКУЩИЕ
                if (prevRow.RegistryID != prevRow.SessionId)
                {
                        // Any row whose RegistryID differs from its SessionId is removed; only
                        // rows whose two ids match are returned.
                        creditorRegistry.esbRegistry.RemoveesbRegistryRow(prevRow);
                    }
                }
            return creditorRegistry;
        }

        /// <summary>
        /// Chooses organization or natural person with IsOrganization. Only organizations get a
        /// name, OGRN, INN and an address built from country, region, city and street; the name
        /// falls back to Surname and then to an empty string. Both kinds get a postal address and,
        /// when present, bank details.
        /// </summary>
        public Кредитор GetCreditorContact(BankContactCollection.ContactRow contactRow)
        {
            Кредитор кредитор = new Кредитор();
            
            // Организация или ФЛ?
            if (IsOrganization(contactRow))
            {
                кредитор.Организация = new Организация
                {
                    Наименование = !contactRow.IsFullnameorganizationNull()
                        ? contactRow.Fullnameorganization
                        : !contactRow.IsSurnameNull()
                            ? contactRow.Surname
                            : string.Empty,
                    ОГРН = !contactRow.IsOgrnNull() ? contactRow.Ogrn : string.Empty,
                    ИНН = !contactRow.IsinnNull() ? contactRow.inn : string.Empty
                };
                var country = !contactRow.IsCountryforAdressNull() ? contactRow.CountryforAdress : string.Empty;
                var region = !contactRow.IsRegionforAdressNull() ? contactRow.RegionforAdress : string.Empty;
                var city = !contactRow.IscityforAdressNull() ? contactRow.cityforAdress : string.Empty;
                var street = !contactRow.IsCityStreetAdressNull() ? contactRow.CityStreetAdress : string.Empty;

                кредитор.Адрес = TextUtils.JoinParts(country, region, city, street, TextUtils.JoinMode.Standard);
            }
            else
            {
                кредитор.Физическое_лицо = new Физическое_лицо
                {
                    Имя = !contactRow.IsNameNull() ? contactRow.Name : string.Empty,
                    Фамилия = !contactRow.IsSurnameNull() ? contactRow.Surname : string.Empty,
                    Отчество = !contactRow.IsSurnamefatherNull() ? contactRow.SurnameFather : string.Empty
                };
            }
            
            // Почтовый адрес считаем здесь
            string indexP = !contactRow.IspostIndexNull() ? contactRow.postIndex : string.Empty;
            string regionP = !contactRow.IspostRegionNull() ? contactRow.postRegion : string.Empty;
            string cityP = !contactRow.IspostCityNull() ? contactRow.postCity : string.Empty;
            string streetP = !contactRow.IspostStreetNull() ? contactRow.postStreet : string.Empty;
            кредитор.Адрес_почтовых_уведомлений = TextUtils.JoinParts(indexP, regionP, cityP, streetP, TextUtils.JoinMode.Standard);
            

            // Bank details are created only if bank, correspondent account, account number or the
            // unstructured text is present; a BIK on its own does not create them.
            if (!contactRow.IsBankCreditNull() || !contactRow.IsCorrespondentCreditNull() || !contactRow.ISRSchedule1CreditNull() || !contactRow.IsUnstructuredCreditNull())
            {
                кредитор.Банковские_реквизиты = new Банковские_реквизиты
                {
                    Банк = !contactRow.IsBankCreditNull() ? contactRow.BankCredit : string.Empty,
                    Кор_счет = !contactRow.IsCorrespondentCreditNull() ? contactRow.CorrespondentCredit : string.Empty,
                    БИК = !contactRow.IsbikCreditNull() ? contactRow.bikCredit : string.Empty,
                    Номер_счета = !contactRow.ISRSchedule1CreditNull() ? contactRow.ISRSchedule1Credit : string.Empty,
                    Неструктурировано = !contactRow.IsUnstructuredCreditNull() ? contactRow.UnstructuredCredit : string.Empty
                };
            }
            return кредитор;
        }

        /// <summary>
        /// With no INN, the counterparty is a person only when its type equals the Person2 group
        /// Guid, and an organization otherwise. A 12-character INN always means a person, and an
        /// INN of any other length means an organization; for example, "1234567890" gives true.
        /// </summary>
        private bool IsOrganization(BankContactCollection.ContactRow contactRow)
        {
            if (contactRow.IsinnNull() || string.IsNullOrEmpty(contactRow.inn))
            {
                if (contactRow.TypeCounterparty == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                    return false;
                return true; // Вообще ошибка, но больше поделать тут нечего, будет краш на проверке/записи XML
            }
            // Считаем по ИНН
            if (contactRow.inn.Length == 12)
                return false;

            if (contactRow.TypeCounterparty == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2) && contactRow.inn.Length == 10)
                return true;

            return true;
        }
        

        /// <summary>
        /// Loads the claim rows for the registry row's RegistryID and turns each one into a
        /// Требование carrying the mapped queue number and its repayments. Dates are written as
        /// dd.MM.yyyy, and the amount uses the current culture's number format.
        /// </summary>
        public List<Требование> GetClaims(CreditorRegistryDataSet.CreditorRow registryRow, Dictionary<Guid, bool> dictAccTransConfirms)
        {
	        var claims = new List<Требование>();
            
            var claimList = new CreditorRegistryDataSet();
            AmountQueries.LoadRecords(registryRow.RegistryID, false, claimList, false, false, new DateTime(0), false);

            foreach (var claim in claimList.esbClaims)
            {
                Требование требование = new Требование
                {
                    Очередь = GetQueueNo(registryRow.Queue),
                    Дата_возникновения = !claim.IsReferenceNull() ? claim.EndDate.ToString("dd.MM.yyyy") : string.Empty,
                    Размер = !claim.IsStatusNull() ? claim.Fee2.ToString() : null,
                    Назначение = !claim.IsKindNull() ? claim.Title2 : null,
                    Основание = !claim.IsLevelNull() ? claim.Address : null,
                    Погашения = GetClaimsHistories(claim, dictAccTransConfirms)
                };
                claims.Add(требование);
            }
            
            return claims;
        }

        /// <summary>
        /// Registry queues 11–15 map to the report queues "1"–"5", and any other value falls back
        /// to "1"; GetCreditors only ever passes 11–15.
        /// </summary>
        private string GetQueueNo(int queue)
        {
            switch (queue)
            {
                case 11: return "1";
                case 12: return "2";
                case 13: return "3";
                case 14: return "4";
                case 15: return "5";
                default: return "1";
            }
        }

        /// <summary>
        /// Keeps a history entry when it has no parent, when its parent is not in the map, or when
        /// the map marks the parent true; only entries whose parent maps to false are left out. For
        /// example, parent P with flag false is excluded, while a parent absent from the map is
        /// included.
        /// </summary>
        public Погашение[] GetClaimsHistories(CreditorRegistryDataSet.CreditorRegistryRow claimRow, Dictionary<Guid, bool> dictAccTransConfirms)
        {
            List<Погашение> claimHistories = new List<Погашение>();
            var esbClaimHistories = LedgerRepository.LoadByGuid(claimRow.Identifier);
            foreach (var item in esbClaimHistories.esbClaimsHistory)
            {
                // Формируем сведения о Транзакциях либо Вручную внесенных по погашениям требований
                if (item.IsParentIdNull() || !dictAccTransConfirms.ContainsKey(item.ParentId2) || dictAccTransConfirms[item.ParentId2])
                {
                    Погашение претензия = new Погашение
                    {
                        Дата = !item.IsColcNull() ? item.ModifiedDate.ToString("dd.MM.yyyy") : string.Empty,
                        Сумма = item.Amount.ToString(), 
                        Реквизиты = !item.IsColbNull() ? item.Name : null
                    };
                    claimHistories.Add(претензия);
                }
            }
            return claimHistories.ToArray();
        }
        #region Сегмент 2. Построение и валидация XML

        /// <summary>
        /// Serializes with indentation, "\n" line breaks, an XML declaration and UTF-8 without a
        /// BOM. The writer is disposed before rewinding so that all its output is flushed into the
        /// stream. The stream is rewound for validation and then again so that callers read it from
        /// the start.
        /// </summary>
        public static MemoryStream BuildXml(Оперативно_рабочая_информация_о_текущих_требованиях data)
        {
            XmlWriterSettings settings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = new System.Text.UTF8Encoding(false)
            };

            XmlSerializer serializer = new XmlSerializer(data.GetType());
            MemoryStream savedStream = new MemoryStream();
            using (XmlWriter stream = XmlWriter.Create(savedStream, settings))
            {
                serializer.Serialize(stream, data);
            }

            savedStream.Position = 0;
            Validate(savedStream, data);
            savedStream.Position = 0;
            return savedStream;
        }

        /// <summary>
        /// Validation runs in the Paused phase; its exceptions propagate to CreateXml, which
        /// rethrows schema and validation errors as they are.
        /// </summary>
        private static void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_текущих_требованиях xmlData)
        {
            OperatingInfoXmlValidator validator = new OperatingInfoXmlValidator();
            validator.Validate(xmlStream, Phase.Paused);
        }

        #endregion
    }
}
