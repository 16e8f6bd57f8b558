/*
 * Assembles the creditor-claims operating report for one manager procedure, serializes it to UTF-8
 * XML and validates it before returning it. FillOperationInfo loads the procedure and debtor, then
 * calls FillCreditors. That walks root registry rows, builds one creditor per contact and appends
 * the claims FillCreditorClaims produces for each row. Claims in turn pull registry entries,
 * repayments, documents, pledges and interest records from their own lookups. BuildXml serializes
 * the tree and checks it with OperatingInfoXmlValidator. The instance keeps a counter for
 * numbering individual creditors, so its output depends on how many reports it has already built.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;
using OBVEVO.DataExchange.DatamartExport;
using OBVEVO.DataExchange.Exceptions;

namespace OBVEVO.DataExchange.Xml
{
    public class OperatingInfoXmlBuilder
    {
        private static ILog logger = LogManager.GetLogger(typeof(OperatingInfoXmlBuilder));
        /// <summary>
        /// Starts at 1 and rises by one for each individual creditor in
        /// FillOrganizationPersonRequisites. It is never reset, so a second report built with the
        /// same instance continues the numbering.
        /// </summary>
        private int zeroNameNumberTypeCounter = 1;

        /// <summary>
        /// Сформировать XML с оперативно-рабочей информацией
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры</param>
        /// <returns></returns>
        public byte[] BuildAndZipXml(Guid manProcId)
        {
            // Returns the validated XML bytes; ToArray takes the whole buffer regardless of the
            // stream position.
            var reportPersonType = FillOperationInfo(manProcId);
            MemoryStream memoryStream = BuildXml(reportPersonType);
            return memoryStream.ToArray();
        }

        public MemoryStream BuildXml(Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип data)
        {
            // Indented UTF-8 output with \n line breaks and an XML declaration, so the declared
            // encoding matches the bytes written to memoryStream.
            XmlWriterSettings xmlSettings = new XmlWriterSettings()
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = Encoding.UTF8
            };

            XmlSerializer serializer = new XmlSerializer(data.GetType());

            MemoryStream memoryStream = new MemoryStream();
            // Disposing the writer flushes all XML into memoryStream before it is read; the
            // MemoryStream itself stays open because the writer does not own it.
            using (XmlWriter writer = XmlWriter.Create(memoryStream, xmlSettings))
            {
                serializer.Serialize(writer, data);
            }

            // Rewound before validation, which reads the stream to its end, and rewound again so
            // the caller receives it from the start.
            memoryStream.Position = 0;
            Validate(memoryStream, data);
            memoryStream.Position = 0;

            return memoryStream;
        }

        public Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип FillOperationInfo(Guid manProcId)
        {
            // The manager procedure and its procedure must exist, because only the first row of
            // each lookup is read through the [0] indexer.
            var manProcIdDS = ManagerProcedureBO.GetByManProcId(manProcId);
            var manProcRow = manProcIdDS.ManagerProcedure[0];
            var procedureDs = ProcedureBO.GetById(manProcRow.procedure_id);
            var procedureRow = procedureDs.Procedure[0];

            var operatingInfo = new Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип();
            // The report date is the local current date at build time, formatted dd.MM.yyyy like
            // every date in this builder.
            operatingInfo.InformationOnDate = DateTime.Now.ToString("dd.MM.yyyy");
            operatingInfo.Debtor = FillDebtor(manProcRow.deptor_id);
            operatingInfo.Casenumber = manProcRow.verdict_def_id;
            operatingInfo.ProcedureType = procedureRow.shortname;

            // на данный момент заполняется пустым значением
            operatingInfo.Features = string.Empty;
            operatingInfo.Creditors = FillCreditors(manProcId);

            return operatingInfo;
        }

        /// <summary>
        /// Заполнить должника
        /// </summary>
        /// <param name="deptorId"></param>
        /// <returns></returns>
        public Должник_Тип FillDebtor(Guid deptorId)
        {
            // When no debtor row is found the result is an empty Должник_Тип; null INN, OGRN or
            // name become empty strings.
            var deptorDs = DataExchangeDeptorBO.GetById(deptorId);
            var result = new Должник_Тип();
            if (deptorDs.Deptor.Count > 0)
            {
                var dr = deptorDs.Deptor[0];
                result.INN = dr.IsinnNull() ? "" : dr.inn;
                result.OGRN = dr.IsogrnNull() ? "" : dr.ogrn;
                result.Наименование = dr.IsnameNull() ? "" : dr.name;
            }
            return result;
        }

        /// <summary>
        /// Заполняем кредиторов
        /// </summary>
        /// <param name="manprocId"></param>
        /// <returns></returns>
        public Кредитор_Тип[] FillCreditors(Guid manprocId)
        {
            var registryDs = GetOpsRegistryDs(manprocId);
            var creditorDict = new Dictionary<Guid, Кредитор_Тип>();

            foreach (CreditorRegistryDS.CreditorRegistryRow registryRow in registryDs.CreditorRegistry)
            {
                Кредитор_Тип creditor = null;
                
                // если кредитор списан и он списан без присоединения - пропускается
                if ((registryRow.queue >= 11 && registryRow.queue <= 15)
                    || registryRow.queue == (int)DBCommon.CreditorRegistryState.LEAVE)
                {
                    continue;
                }

                // Creditors are cached by contact_id so that several registry rows of one contact
                // feed the same creditor. A contact with no Contact row is skipped for this row
                // and looked up again on the next row.
                if (!creditorDict.ContainsKey(registryRow.contact_id))
                {
                    var contactDs = ContactBO.GetById(registryRow.contact_id);
                    if (contactDs.Contact.Count > 0)
                    {
                        creditor = FillCreditorContact(contactDs.Contact[0]);
                        creditorDict.Add(registryRow.contact_id, creditor);
                    }
                    else
                    {
                        continue;
                    }
                }
                else
                {
                    creditor = creditorDict[registryRow.contact_id];
                }

                // Claims are built per registry row even for a cached creditor, so each row's
                // queue and part apply only to its own claims.
                var claims = FillCreditorClaims(registryRow);

                // Claims accumulate across rows: a contact whose two root registry rows yield 2
                // and 3 claims ends with 5. When the first row yields none, Claims becomes an
                // empty array, so it is never null by the final Length filter.
                if (creditor.Claims != null)
                {
                    var claimList = creditor.Claims.ToList();
                    claimList.AddRange(claims);
                    creditor.Claims = claimList.ToArray();
                }
                else
                {
                    creditor.Claims = claims.ToArray();
                }
            }

            // отбрасываем тех кредиторов, requirements которых оказались пустыми
            return creditorDict.Values.Where(c => c.Claims.Length > 0).ToArray();
        }

        /// <summary>
        /// Loads all registry rows for the procedure and keeps only root rows, those whose
        /// registry_id equals root_id. The loop runs backwards so removing a row does not shift the
        /// rows still to be visited.
        /// </summary>
        private CreditorRegistryDS GetOpsRegistryDs(Guid manProcId)
        {
            CreditorRegistryDS registryDs = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllByManProcIdRTK(manProcId, registryDs);
            for (int i = registryDs.CreditorRegistry.Count - 1; i >= 0; i--)
            {
                var row = registryDs.CreditorRegistry[i];
                if (row.registry_id != row.root_id)
                {
                    registryDs.CreditorRegistry.RemoveCreditorRegistryRow(row);
                }
            }
            return registryDs;
        }

        /// <summary>
        /// Заполнить строкой запись о кредиторе
        /// </summary>
        /// <param name="contactRow"></param>
        /// <returns></returns>
        public Кредитор_Тип FillCreditorContact(ContactDS.ContactRow contactRow)
        {
            var result = new Кредитор_Тип();
            result.ID_Кредитора = contactRow.contact_id;
            // IsOrganization decides whether Organization or FL is filled; exactly one of them is
            // set per creditor.
            result.IsOrganization = ProcessIsOrganization(contactRow);

            if (result.IsOrganization)
            {
                FillOrganizationCompanyRequisites(contactRow, result);

            }
            else
            {
                FillOrganizationPersonRequisites(contactRow, result);
            }

            // Данные в 2-ой редакции
            string indexCom = !contactRow.Ispost_index2Null() ? contactRow.post_index2 : string.Empty;
            string regionCom = !contactRow.Isregion2Null() ? contactRow.region2 : string.Empty;
            string cityCom = !contactRow.Iscity2Null() ? contactRow.city2 : string.Empty;
            string streetCom = !contactRow.Isa_address2Null() ? contactRow.a_address2 : string.Empty;
            // PostAdress uses the second set of address fields and is set for every creditor. An
            // organization additionally gets Адрес from the first set in
            // FillOrganizationCompanyRequisites. Missing parts are passed to StringUtils.Address
            // as empty strings.
            result.PostAdress = StringUtils.Address(indexCom, regionCom, cityCom, streetCom, StringUtils.AddressForm.OneRow);

            // BankData is null when the contact has no bank details at all.
            result.BankData = FillCreditorBank(contactRow);
            
            return result;
        }

        /// <summary>
        /// Returns false in only two cases: the INN is missing or empty and the type is Person, or
        /// the INN has 12 characters. Everything else counts as an organization. That includes a
        /// Person-typed contact with a 10- or 11-character INN, which reaches a return of true.
        /// </summary>
        private bool ProcessIsOrganization(ContactDS.ContactRow row)
        {
            
            if (row.IsinnNull() || string.IsNullOrEmpty(row.inn)) // для контактов Компаний и для контактов с инн без уточнения типа
            {
                if (row.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person))
                {
                    return false;
                }

                return true;
            }

            if (row.inn.Length == 12)
            {
                return false;
            }

            if (row.type_id == DBCommon.GetGuid(DBCommon.ContactType.Person) && row.inn.Length == 10)
            {
                return true;
            }

            if (row.type_id != DBCommon.GetGuid(DBCommon.ContactType.Person)) // любые контакты, которые не Физические лица
            {
                return true;
            }

            return true;
        }
        
        public Банковские_Реквизиты_Тип FillCreditorBank(ContactDS.ContactRow contactRow)
        {
            var result = new Банковские_Реквизиты_Тип();
            result.Банк = new Банк();
            result.Банк.Bik = !contactRow.Isbank_bikNull() ? contactRow.bank_bik : string.Empty;
            result.Банк.KorAccountNumber = !contactRow.Isbank_korrschetNull() ? contactRow.bank_korrschet : string.Empty;
            result.Банк.Наименование = !contactRow.Isbank_nameNull() ? contactRow.bank_name : string.Empty;
            result.AccountNumber = !contactRow.Isbank_licschetNull() ? contactRow.bank_licschet : string.Empty;

            // Returns null instead of an empty object when all four values are empty, so a
            // creditor without any bank data carries no BankData.
            if (string.IsNullOrEmpty(result.Банк.Bik)
                && string.IsNullOrEmpty(result.Банк.KorAccountNumber)
                && string.IsNullOrEmpty(result.Банк.Наименование) 
                && string.IsNullOrEmpty(result.AccountNumber) )
            {
                return null;
            }

            return result;
        }

        /// <summary>
        /// Fills FL with fixed first and last names and the current counter value as patronymic,
        /// then increments the counter: the first individual creditor gets "1", the second "2". No
        /// field of contactRow is read.
        /// </summary>
        private void FillOrganizationPersonRequisites(ContactDS.ContactRow contactRow, Кредитор_Тип creditor)
        {
            var flType = new Физическое_лицо_Тип
            {
                Имя = "Лицо",
                Фамилия = "Физ",
                Отчество = zeroNameNumberTypeCounter.ToString()
            };

            creditor.FL = flType;

            zeroNameNumberTypeCounter++;
        }

        private void FillOrganizationCompanyRequisites(ContactDS.ContactRow contactRow, Кредитор_Тип creditor)
        {
            creditor.Organization = new Организация_Тип();
            // Наименование prefers a non-empty shortname, falls back to lastname, and becomes an
            // empty string when lastname is null.
            if (!contactRow.IsshortnameNull() && !string.IsNullOrEmpty(contactRow.shortname))
            {
                creditor.Organization.Наименование = contactRow.shortname;
            }
            else
            {
                creditor.Organization.Наименование = contactRow.IslastnameNull() ? string.Empty : contactRow.lastname;
            }

            string index = !contactRow.Ispost_indexNull() ? contactRow.post_index : string.Empty;
            string region = !contactRow.Isregion1Null() ? contactRow.region1 : string.Empty;
            string city = !contactRow.IscityNull() ? contactRow.city : string.Empty;
            string street = !contactRow.Isa_addressNull() ? contactRow.a_address : string.Empty;

            creditor.Organization.Адрес = StringUtils.Address(index, region, city, street, StringUtils.AddressForm.OneRow);

            //заполняем ИНН ОГРН
            creditor.Organization.INN = contactRow.IsinnNull() ? string.Empty : contactRow.inn;
            creditor.Organization.OGRN = contactRow.IsogrnNull() ? string.Empty : contactRow.ogrn;
        }

        /// <summary>
        /// Заполнить требования кредитора
        /// </summary>
        /// <param name="registryRow">строка таблицы реестра к кредитору</param>
        /// <returns></returns>
        public List<Требование_Тип> FillCreditorClaims(CreditorRegistryDS.CreditorRegistryRow registryRow)
        {
            // Works in two passes. Rows with claim_ref_id are interest records grouped under the
            // claim they reference, and all other rows become requirements. Interest lists are
            // attached afterwards, so the order of rows in the result set does not matter.
            var requirementsDS = CaseBookCreditorClaimBO.GetCreditorClaimsByRegistryId(registryRow.registry_id);
            var requirementsList = new List<Требование_Тип>();

            var percentsDictionary = new Dictionary<Guid, List<Проценты_за_время_процедур_Тип>>();

            foreach (var requirementRow in requirementsDS.CreditorClaim)
            {
                Требование_Тип requirement;

                if (!requirementRow.Isclaim_ref_idNull()) // если это запись о процентах
                {
                    var percentRecord = FillPercentInfo(requirementRow);
                    if (percentsDictionary.ContainsKey(requirementRow.claim_ref_id))
                    {
                        var percentsList = percentsDictionary[requirementRow.claim_ref_id];
                        percentsList.Add(percentRecord);
                    }
                    else
                    {
                        var percentsList = new List<Проценты_за_время_процедур_Тип>();
                        percentsList.Add(percentRecord);
                        percentsDictionary.Add(requirementRow.claim_ref_id, percentsList);
                    }
                }
                else // для требований которые не котируются как проценты
                {
                    requirement = new Требование_Тип();

                    requirement.ClaimId = requirementRow.claim_id;
                    // The queue code comes from the registry row, so every requirement of one row
                    // shares it; isExclude is always false here.
                    requirement.Queue = GetReportQueue(registryRow.queue, registryRow.part, false);
                    // True for any registry state whose numeric value lies between OUT_CONFIRMED
                    // and EXCLUDED_CONFIRMED inclusive. It decides whether the entry date is
                    // written as Внесено_за_реестр or Внесено.
                    var isOutOfRegistry = registryRow.queue >= (int)DBCommon.CreditorRegistryState.OUT_CONFIRMED &&
                        registryRow.queue <= (int)DBCommon.CreditorRegistryState.EXCLUDED_CONFIRMED;
                    requirement.Registry = FillCreditorClaimRegister(requirementRow, isOutOfRegistry);
                    requirement.CreationDate = !requirementRow.Isclaim_dateNull() ? requirementRow.claim_date.ToString("dd.MM.yyyy") : string.Empty;
                    // ClaimSum keeps its default when claim_sum is null.
                    if (!requirementRow.Isclaim_sumNull())
                        requirement.ClaimSum = requirementRow.claim_sum;
                    requirement.ObligationType = !requirementRow.IscommitmentNull() ? requirementRow.commitment : string.Empty;
                    requirement.Основания = FillCreditorClaimReasons(requirementRow);
                    requirement.ClaimHistories = FillCreditorClaimHistories(requirementRow);
                    requirement.Documents = FillCreditorClaimDocuments(requirementRow);

                    // Pledges are loaded only for main-part claims in the three states accepted by
                    // CanHaveClaimPawns; otherwise ClaimPawns stays unset.
                    if (CanHaveClaimPawns(registryRow.queue, registryRow.part))
                    {
                        requirement.ClaimPawns = FillCreditorClaimPawns(requirementRow);
                    }

                    requirementsList.Add(requirement);
                }
            }

            // An interest record whose claim_ref_id matches no requirement of this registry row is
            // dropped. Requirements with no interest records keep PercentsWhileProcedure unset.
            foreach (var requirement in requirementsList)
            {
                if (percentsDictionary.ContainsKey(requirement.ClaimId))
                {
                    var percentsList = percentsDictionary[requirement.ClaimId];
                    requirement.PercentsWhileProcedure = percentsList.ToArray();
                }
            }

            return requirementsList;
        }

        public bool CanHaveClaimPawns(int queue, int part)
        {
            // True only when the state is INCLUDE_WITHOUT_ANY_LAWSUIT, INCLUDE_WITH_LAWSUIT or
            // CONFIRMED and the part is Main; CONFIRMED with the Percent part, for example, gives
            // false.
            switch (queue)
            {
                case (int)DBCommon.CreditorRegistryState.INCLUDE_WITHOUT_ANY_LAWSUIT:
                case (int)DBCommon.CreditorRegistryState.INCLUDE_WITH_LAWSUIT:
                case (int)DBCommon.CreditorRegistryState.CONFIRMED:
                    return part == (int)DBCommon.ClaimPart.Main ? true : false;
            }

            return false;
        }

        /// <summary>
        /// Заполнить данные о включении в реестр
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Реестр_Тип FillCreditorClaimRegister(CreditorRegistryDS.CreditorClaimRow claimRow, bool isClaimOutOfRegister)
        {
            var registry = new Реестр_Тип();

            // Without date_in no entry element is written, even when reason is present. The
            // exclusion element depends only on exclude_date.
            if (!claimRow.Isdate_inNull())
            {
                if (isClaimOutOfRegister)
                {
                    registry.Внесено_за_реестр = new Реестр_документ_Тип();
                    registry.Внесено_за_реестр.Дата = claimRow.date_in.ToString("dd.MM.yyyy");
                    registry.Внесено_за_реестр.Основание = claimRow.IsreasonNull() ? string.Empty : claimRow.reason;
                }
                else
                {
                    registry.Внесено = new Реестр_документ_Тип();
                    registry.Внесено.Дата = claimRow.date_in.ToString("dd.MM.yyyy");
                    registry.Внесено.Основание = claimRow.IsreasonNull() ? string.Empty : claimRow.reason;
                }
            }

            if (!claimRow.Isexclude_dateNull())
            {
                registry.Исключено = new Реестр_документ_Тип();
                registry.Исключено.Дата = claimRow.exclude_date.ToString("dd.MM.yyyy");
                registry.Исключено.Основание = claimRow.Isexclude_reasonNull() ? string.Empty : claimRow.exclude_reason;
            }

            return registry;
        }

        /// <summary>
        /// Заполнить данные об основаниях к требованию
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Основания_Тип FillCreditorClaimReasons(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            var reasons = new Основания_Тип();
            // Only the textual reason is filled; a null reason becomes an empty string.
            reasons.Текстом = claimRow.IsreasonNull() ? string.Empty : claimRow.reason;

            return reasons;
        }

        /// <summary>
        /// Заполнить данные о погашениях заявленного требования
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Погашение_Тип[] FillCreditorClaimHistories(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            var historyList = new List<Погашение_Тип>();
            // Only root history records for the claim are read, and each becomes one repayment
            // entry. Date and comment become empty strings when null, and Сумма stays unset when
            // sum_paid is null.
            var historiesDS = CreditorClaimHistoryBO.GetRootClaimHistoriesByClaimId(claimRow.claim_id);

            foreach (var historyRow in historiesDS.CreditorClaimHistory)
            {
                var history = new Погашение_Тип();

                history.Дата = !historyRow.Isdate_paidNull() ? historyRow.date_paid.ToString("dd.MM.yyyy") : string.Empty;
                history.Основания = !historyRow.IscommentNull() ? historyRow.comment : string.Empty;

                if (!historyRow.Issum_paidNull())
                {
                    history.Сумма = historyRow.sum_paid;
                }

                if (!historyRow.Isdate_inNull())
                {
                    history.Реестр = new Реестр_Тип();
                    history.Реестр.Внесено = new Реестр_документ_Тип();
                    history.Реестр.Внесено.Дата = historyRow.date_in.ToString("dd.MM.yyyy");
                    // note is copied when present, so a null note leaves the reason element empty or
                    // absent.
                    history.Реестр.Внесено.Основание = historyRow.IsnoteNull() ? null : historyRow.note;
                }

                historyList.Add(history);
            }

            return historyList.ToArray();
        }

        public Залог_Тип[] FillCreditorClaimPawns(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            var pawnList = new List<Залог_Тип>();
            // Reads root pledge records for the claim. A null pawn_sum leaves the amount unset,
            // and a null contract gives an empty Основания.
            var pawnDS = CreditorClaimPawnBO.GetRootPawnsByClaimID(claimRow.claim_id);

            foreach (var pawnRow in pawnDS.CreditorClaimPawn)
            {
                var claimPawn = new Залог_Тип();

                if (!pawnRow.Ispawn_sumNull())
                    claimPawn.Размер_залогового_обеспечения = pawnRow.pawn_sum;
                claimPawn.Основания = !pawnRow.IscontractNull() ? pawnRow.contract : string.Empty;

                pawnList.Add(claimPawn);
            }

            return pawnList.ToArray();
        }

        /// <summary>
        /// Заполнить процентные записи
        /// </summary>
        /// <param name="percentClaimRow"></param>
        /// <returns></returns>
        public Проценты_за_время_процедур_Тип FillPercentInfo(CreditorRegistryDS.CreditorClaimRow percentClaimRow)
        {
            var percentInfo = new Проценты_за_время_процедур_Тип();

            if (!percentClaimRow.Isperc_rateNull())
            {
                // The product is cast to int, which truncates: perc_rate 0.125 gives 12, and
                // 0.1299 also gives 12.
                percentInfo.Rate = (int)(percentClaimRow.perc_rate * 100);
            }

            percentInfo.Foundations = percentClaimRow.IsreasonNull() ? string.Empty : percentClaimRow.reason;

            // A period is built only when both claim_date and perc_period are present.
            if (!percentClaimRow.Isclaim_dateNull() && !percentClaimRow.Isperc_periodNull())
            {
                Период_Тип period = new Период_Тип();
                period.Окончание = percentClaimRow.claim_date.ToString("dd.MM.yyyy");

                // Окончание is claim_date and Начало lies perc_period days earlier, so "30" places
                // Начало 30 days before it. Text that does not parse leaves perCount at 0, so both
                // dates are equal.
                int perCount = 0;
                if (!percentClaimRow.Isperc_periodNull() && percentClaimRow.perc_period != string.Empty)
                {
                    int.TryParse(percentClaimRow.perc_period, out perCount);
                }

                period.Начало = percentClaimRow.claim_date.AddDays(-1 * perCount).ToString("dd.MM.yyyy");

                if (!string.IsNullOrEmpty(period.Начало) && !string.IsNullOrEmpty(period.Окончание))
                {
                    percentInfo.AccrualPeriod = period;
                }                
            }

            // Registry is always set, possibly empty. Entry and exclusion follow the same rules as
            // FillCreditorClaimRegister, but without the out-of-registry variant.
            percentInfo.Registry = new Реестр_Тип();
            if (!percentClaimRow.Isdate_inNull())
            {
                percentInfo.Registry.Внесено = new Реестр_документ_Тип();
                percentInfo.Registry.Внесено.Дата = percentClaimRow.date_in.ToString("dd.MM.yyyy");
                percentInfo.Registry.Внесено.Основание = percentClaimRow.IsreasonNull() ? string.Empty : percentClaimRow.reason;
            }

            if (!percentClaimRow.Isexclude_dateNull())
            {
                percentInfo.Registry.Исключено = new Реестр_документ_Тип();
                percentInfo.Registry.Исключено.Дата = percentClaimRow.exclude_date.ToString("dd.MM.yyyy");
                percentInfo.Registry.Исключено.Основание = percentClaimRow.Isexclude_reasonNull() ? string.Empty : percentClaimRow.exclude_reason;
            }

            // Sum keeps its default when claim_sum is null.
            if (!percentClaimRow.Isclaim_sumNull())
                percentInfo.Sum = percentClaimRow.claim_sum;

            return percentInfo;
        }

        /// <summary>
        /// Заполнить информацию о документах
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Документ_Тип[] FillCreditorClaimDocuments(CreditorRegistryDS.CreditorClaimRow claimRow)
        {
            var docList = new List<Документ_Тип>();

            // At most one document is produced per claim, identified by casebook_doc_id. Вид comes
            // from the first matching court document and stays unset when none is found.
            if (!claimRow.Iscasebook_doc_idNull())
            {
                var docs = CourtDocumentsBO.GetCourtDocumentByCaseBookId(claimRow.casebook_doc_id);

                var doc = new Документ_Тип();
                doc.Идентификатор = claimRow.casebook_doc_id;

                if (docs.CourtDocuments.Count > 0)
                {
                    doc.Вид = docs.CourtDocuments[0].type.GetTypeNameById();
                }

                docList.Add(doc);
            }

            return docList.ToArray();
        }

        /// <summary>
        /// Maps a registry state to the report's queue code. Out-of-registry states give "1" or
        /// "2", included states give "3" and excluded states give "4", with ".1" for the Percent
        /// part where shown. isExclude only changes INCLUDE_WITH_LAWSUIT, turning "3" into "4". Any
        /// unlisted state yields "3"; EXCLUDED_CONFIRMED with Percent, for example, gives "4.1".
        /// </summary>
        private string GetReportQueue(int queue, int part, bool isExclude)
        {
            switch (queue)
            {
                case (int)DBCommon.CreditorRegistryState.OUT_CORRECT:
                    return "1"; // Признано обоснованным вне реестра
                case (int)DBCommon.CreditorRegistryState.OUT_REJECT:
                    return "2"; // Отклонено вне реестра
                case (int)DBCommon.CreditorRegistryState.INCLUDE_WITHOUT_ANY_LAWSUIT:
                    return (part == (int)DBCommon.ClaimPart.Percent) ? "3.1" : "3"; // Признано обоснованным после проверки и включено в реестр
                case (int)DBCommon.CreditorRegistryState.INCLUDE_WITH_LAWSUIT:
                    if (isExclude)
                        return (part == (int)DBCommon.ClaimPart.Percent) ? "4.1" : "4"; // Исключено из реестра
                    else
                        return (part == (int)DBCommon.ClaimPart.Percent) ? "3.1" : "3"; // Признано обоснованным после проверки и включено в реестр
                case (int)DBCommon.CreditorRegistryState.OUT_CONFIRMED:
                    return "1"; // Признано обоснованным вне реестра
                case (int)DBCommon.CreditorRegistryState.OUT_REJECT_CONFIRMED:
                    return "2"; // Отклонено вне реестра
                case (int)DBCommon.CreditorRegistryState.CONFIRMED:
                    return (part == (int)DBCommon.ClaimPart.Percent) ? "3.1" : "3"; // Включено в реестр
                case (int)DBCommon.CreditorRegistryState.EXCLUDED_CONFIRMED:
                    return (part == (int)DBCommon.ClaimPart.Percent) ? "4.1" : "4"; // Исключено из реестра
            }
            return "3";
        }

        private void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип data)
        {
            var validator = new OperatingInfoXmlValidator();
            try
            {
                // Checked against the schema selected by DatamartXmlTypes.Registry. Only
                // XmlSchemaException is caught, logged and rewrapped as a plain Exception;
                // exceptions of other types pass through unchanged.
                validator.Validate(xmlStream, DatamartXmlTypes.Registry);
            }
            catch (System.Xml.Schema.XmlSchemaException ex)
            {
                logger.Error("Некорректная XSD схема", ex);
                throw new Exception("Некорректная XSD схема", ex);
            }
        }

    }
}
