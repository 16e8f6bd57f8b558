/*
 * Turns one procedure id into a validated creditor-claims XML document. FillOperationInfo loads
 * the procedure, its main record, the debtor and the filtered creditor registry, and maps them
 * into the serializable model. BuildXml serializes that model as indented UTF-8, checks it against
 * the schema for Phase.Created and returns a rewound stream. Creditors are gathered row by row
 * into a dictionary keyed by creditor id. Interest rows are attached to their claims in a second
 * pass. The instance keeps a counter for individual creditors that carries over between calls.
 */
using AmaCore;
using Api;
using App.CreditorDemands;
using App.Data4;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using DataSync;
using log4net;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace OBVEVO.DataExchange.Xml
{

    public class OperatingInfoXmlBuilder
    {
        static ILog _log = LogManager.GetLogger(typeof(OperatingInfoXmlBuilder));

        /// <summary>
        /// Starts at 1 and grows by one for each creditor classed as an individual. It lives on the
        /// instance, so a second build with the same builder continues the numbering from where the
        /// first stopped.
        /// </summary>
        private int _physContactCount = 1;

        /// <summary>
        /// Построить Xml и вернуть его в виде массива байт
        /// </summary>
        /// <param name="manProcId"></param>
        /// <returns></returns>
        public byte[] BuildAndZipXml(Guid manProcId)
        {
            // Serialization and validation both happen inside BuildXml, so a schema failure
            // surfaces here as an exception and no bytes are returned.
            var operatingInfoXmlModel = FillOperationInfo(manProcId);
            // ToArray copies the whole buffer whatever Position is, giving the XML exactly as
            // written; no compression happens at this step.
            return BuildXml(operatingInfoXmlModel).ToArray();
        }

        public MemoryStream BuildXml(Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип data)
        {
            // Encoding.UTF8 carries a byte-order mark, so the stream starts with it, followed by
            // the XML declaration. Newlines are a single LF.
            var xmlWriterSettings = new XmlWriterSettings
            {
                Indent = true,
                NewLineChars = "\n",
                OmitXmlDeclaration = false,
                Encoding = Encoding.UTF8
            };

            var xmlSerializer = new XmlSerializer(data.GetType());
            var xmlStream = new MemoryStream();
            // The writer must be disposed before the stream is rewound, because disposal flushes
            // its buffered output; reading earlier could see a truncated document.
            using (var xmlWriter = XmlWriter.Create(xmlStream, xmlWriterSettings))
            {
                xmlSerializer.Serialize(xmlWriter, data);
            }
            // Rewinds so that the validating reader starts at the declaration rather than at the
            // end of the stream.
            xmlStream.Position = 0;

            // Throws when the document breaks the schema. The reader used there leaves the stream
            // open (CloseInput defaults to false), so the stream can still be returned.
            Validate(xmlStream, data);

            // Validation read the stream to its end, so it is rewound again for the caller.
            xmlStream.Position = 0;

            return xmlStream;
        }

        /// <summary>
        /// Заполнить операционную информацию
        /// </summary>
        /// <param name="manProcId"></param>
        /// <returns></returns>
        public Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип FillOperationInfo(Guid manProcId)
        {
            // DataSource[0] assumes the procedure and its main record exist; an unknown id fails
            // here before anything is built.
            var manProcRow = ProcedureService.LoadByIdentifier(manProcId).DataSource[0];
            var mainFileRow = RecordQueries.LoadByIdInTransaction(manProcRow.FileId, null, null).DataSource[0];
            // Features is empty and Schema stays null, so ShouldSerializeFeatures and
            // ShouldSerializeSchema drop both elements. Today's date goes through the model's date
            // helper.
            var operatingInfoModel = new Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип
            {
                InformationOnDate = DateTime.Now.ToString("dd.MM.yyyy"),
                Debtor = FillDebtor(manProcRow.CaseDebtorId),
                Casenumber = manProcRow.CaseNumber,
                ProcedureType = mainFileRow.ManageTypeName,
                Features = string.Empty,
                Creditors = FillCreditors(manProcId)
            };


            return operatingInfoModel;
        }

        /// <summary>
        /// Заполнить данные о должнике
        /// </summary>
        /// <param name="deptorId"></param>
        /// <returns></returns>
        public Должник_Тип FillDebtor(Guid deptorId)
        {
            // Unlike the procedure lookup, a missing debtor is tolerated. The model keeps null
            // fields and is still attached, which yields a Должник element with no children.
            var debtor = PersonRecordLoader.LoadByGuid(deptorId);

            var debtorModel = new Должник_Тип();

            if (debtor.DataSource.Count > 0)
            {
                DebtorTable.DebtorRow debtorRow = debtor.DataSource[0];

                // Null columns become empty strings. Должник_Тип then omits a blank ИНН and ОГРН,
                // while an empty Наименование is still written.
                debtorModel.INN = debtorRow.IsInnNull() ? "" : debtorRow.Inn;
                debtorModel.OGRN = debtorRow.IsOgrnNull() ? "" : debtorRow.Ogrn;
                debtorModel.Наименование = debtorRow.IsLongNameNull() ? "" : debtorRow.LongName;
            }

            return debtorModel;
        }

        /// <summary>
        /// Заполнение кредиторов
        /// </summary>
        /// <param name="manprocId"></param>
        /// <returns></returns>
        public Кредитор_Тип[] FillCreditors(Guid manprocId)
        {
            // Only rows whose ClaimResultId equals SessionId reach this loop.
            var registry = GetCreditorRegistryByManProcId(manprocId);
            // Keyed by creditor id, so several registry rows of one creditor merge into a single
            // Кредитор element whose claims accumulate.
            var creditorsDictionary = new Dictionary<Guid, Кредитор_Тип>();
            foreach (CreditorRegistryDataSet.CreditorRow registryRow in registry.Creditor)
            {
                //отбрасываем кредиторов в не подлежащих исключению очередях
                Кредитор_Тип creditorModel = null;
                // Queues 11 to 15 and 100 are skipped on every row of a creditor.
                if ((registryRow.QueueNo >= 11 && registryRow.QueueNo <= 15) || registryRow.QueueNo == 100)
                {
                    continue;
                }

                if (!creditorsDictionary.ContainsKey(registryRow.CreditorId))
                {
                    // The contact is loaded only for a creditor not yet in the dictionary. If it
                    // has no rows, this registry row is dropped, and the lookup is tried again on
                    // the creditor's next row.
                    var contact = AddressRepository.LoadByKey(registryRow.CreditorId, null, null);
                    if (contact.DataSource.Count <= 0)
                    {
                        continue;
                    }
                    //заполняем кредитора
                    creditorModel = FillCreditorContact(contact.DataSource[0]);
                    //закидываем в словарь
                    creditorsDictionary.Add(registryRow.CreditorId, creditorModel);
                }
                else
                {
                    // Later rows reuse the same model, so contact data comes from the first
                    // successful row and only claims are added.
                    creditorModel = creditorsDictionary[registryRow.CreditorId];
                }

                var claims = FillCreditorClaims(registryRow);
                // Claims is null only right after the model is created. After that the array is
                // rebuilt with the new claims appended after the earlier ones.
                if (creditorModel.Claims != null)
                {
                    var currentClaimsList = creditorModel.Claims.ToList();
                    currentClaimsList.AddRange(claims);
                    creditorModel.Claims = currentClaimsList.ToArray();
                }
                else
                {
                    creditorModel.Claims = claims.ToArray();
                }
            }

            // Every model has a non-null Claims array by now, so the filter only drops creditors
            // whose rows produced no claims. For example, rows yielding 2 and 0 claims give a
            // creditor with 2, while a creditor whose rows all yield none disappears.
            return creditorsDictionary.Values.Where(cr => cr.Claims.Length > 0).ToArray();
        }

        private CreditorRegistryDataSet GetCreditorRegistryByManProcId(Guid manProcId)
        {
            var registry = new CreditorRegistryDataSet();
            DataSetLoader2.LoadDataSetByOwner(manProcId, registry);
            //отфильтруем активные требования
            for (int i = registry.Creditor.Count - 1; i >= 0; i--)
            {
                // The loop runs backwards because Remove shifts later rows down; a forward index
                // would skip the row after each removal.
                CreditorRegistryDataSet.CreditorRow item = registry.Creditor[i];
                if (item.ClaimResultId != item.SessionId)
                {
                    registry.Creditor.Remove(item);
                }
            }

            return registry;
        }

        /// <summary>
        /// Заполнить данные о контактной информации кредиторов
        /// </summary>
        /// <param name="contactRow"></param>
        /// <returns></returns>
        public Кредитор_Тип FillCreditorContact(BankContactCollection.ContactRow contactRow)
        {
            var creditor = new Кредитор_Тип();

            creditor.ID_Кредитора = contactRow.CreditorId;

            // IsOrganization decides which of Организация or Физическое_лицо Кредитор_Тип writes,
            // so it must be set before either branch fills data.
            creditor.IsOrganization = IsOrganization(contactRow);
            if (creditor.IsOrganization)
            {
                FillCreditorContactOrganization(contactRow, creditor);
            }
            else
            {
                FillCreditorContactPhysical(contactRow, creditor);
            }

            // The postal address always uses the Yur* columns, whatever the creditor kind; missing
            // parts become empty strings before TextUtils.JoinParts combines them.
            var postalIndex = !contactRow.IsYurPostCodeNull() ? contactRow.YurPostCode : string.Empty;
            var city = !contactRow.IsYurCityNull() ? contactRow.YurCity : string.Empty;
            var street = !contactRow.IsYurStreetNull() ? contactRow.YurStreet : string.Empty;
            var house = !contactRow.IsYurHouseNumberWithPrefixNull() ? contactRow.YurHouseNumberWithPrefix : string.Empty;

            creditor.PostAdress = TextUtils.JoinParts(postalIndex, city, street, house, TextUtils.JoinMode.Standard);

            // May be null when no bank detail is present, which makes the Банковские_реквизиты
            // element disappear.
            creditor.BankData = FillCreditorBank(contactRow);

            return creditor;
        }

        /// <summary>
        /// Classifies by INN length and creditor type. A missing or empty INN means an individual
        /// only for the Person2 type, and an organisation otherwise. A 12-character INN means an
        /// individual for any type, and any other INN means an organisation. Examples: empty INN
        /// with Person2 gives false, 12 digits give false, 10 digits give true.
        /// </summary>
        private bool IsOrganization(BankContactCollection.ContactRow contactRow)
        {
            if (contactRow.IsInnNull() || string.IsNullOrEmpty(contactRow.Inn))
            {
                if (contactRow.CreditorTypeId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2))
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            else
            {
                if (contactRow.Inn.Length == 12)
                {
                    return false;
                }
                else if (contactRow.CreditorTypeId == RecordHelper.GetEnumGuid(RecordHelper.CreditorGroup.Person2) && contactRow.Inn.Length == 10)
                {
                    return true;
                }
            }

            return true;
        }

        /// <summary>
        /// Заполнить данные о банке кредитора
        /// </summary>
        /// <param name="contactRow"></param>
        /// <returns></returns>
        public Банковские_Реквизиты_Тип FillCreditorBank(BankContactCollection.ContactRow contactRow)
        {
            // Empty strings for missing columns make Банк omit БИК and Кор.счёт and make
            // Банковские_Реквизиты_Тип omit Номер_счёта, while an empty bank name is still
            // written.
            var bank = new Банковские_Реквизиты_Тип();
            bank.Банк = new Банк();
            bank.Банк.Bik = !contactRow.IsBikNull() ? contactRow.Bik : string.Empty;
            bank.Банк.KorAccountNumber = !contactRow.IsCorAccountNull() ? contactRow.CorAccount : string.Empty;
            bank.Банк.Наименование = !contactRow.IsBankLongNameNull() ? contactRow.BankLongName : string.Empty;

            bank.AccountNumber = !contactRow.IsBankAccountNumberNull() ? contactRow.BankAccountNumber : string.Empty;

            // The whole block is dropped by returning null only when all four values are empty.
            // One non-empty field, such as just an account number, keeps it.
            if (string.IsNullOrEmpty(bank.Банк.Bik) && string.IsNullOrEmpty(bank.Банк.KorAccountNumber) && string.IsNullOrEmpty(bank.Банк.Наименование) && string.IsNullOrEmpty(bank.AccountNumber))
            {
                return null;
            }

            return bank;
        }

        /// <summary>
        /// Заполнить данные о ФЛ
        /// </summary>
        /// <param name="contactRow"></param>
        /// <param name="creditor"></param>
        private void FillCreditorContactPhysical(BankContactCollection.ContactRow contactRow, Кредитор_Тип creditor)
        {
            // Nothing from contactRow is used. The surname and given name are fixed text and the
            // patronymic is the running counter, so the first individual gets "1", the next "2",
            // and so on.
            var fl = new Физическое_лицо_Тип() { Имя = "Лицо", Фамилия = "Физ", Отчество = this._physContactCount.ToString() };
            creditor.FL = fl;

            this._physContactCount++;
        }

        /// <summary>
        /// Заполнить данные о организации
        /// </summary>
        /// <param name="contactRow"></param>
        /// <param name="creditor"></param>
        private void FillCreditorContactOrganization(BankContactCollection.ContactRow contactRow, Кредитор_Тип creditor)
        {
            // Uses the EGRUL long name when it is present and non-empty, falls back to LongName,
            // and then to an empty string.
            creditor.Organization = new Организация_Тип();

            if (!contactRow.IsEgrulLongNameNull() && !string.IsNullOrEmpty(contactRow.EgrulLongName))
            {
                creditor.Organization.Наименование = contactRow.EgrulLongName;
            }
            else
            {
                creditor.Organization.Наименование = contactRow.IsLongNameNull() ? string.Empty : contactRow.LongName;
            }

            // This organisation address comes from the Fact* columns, separately from the
            // Yur*-based postal address set by FillCreditorContact.
            var postalIndex = !contactRow.IsFactPostCodeNull() ? contactRow.FactPostCode : string.Empty;
            var city = !contactRow.IsFactCityNull() ? contactRow.FactCity : string.Empty;
            var street = !contactRow.IsFactStreetNull() ? contactRow.FactStreet : string.Empty;
            var house = !contactRow.IsFactHouseNumberWithPrefixNull() ? contactRow.FactHouseNumberWithPrefix : string.Empty;

            creditor.Organization.Адрес = TextUtils.JoinParts(postalIndex, city, street, house, TextUtils.JoinMode.Standard);

            // Blank ИНН or ОГРН values are then left out by the ShouldSerialize methods of
            // Организация_Тип.
            creditor.Organization.INN = !contactRow.IsInnNull() ? contactRow.Inn : string.Empty;
            creditor.Organization.OGRN = contactRow.IsOgrnNull() ? string.Empty : contactRow.Ogrn;
        }


        /// <summary>
        /// Заполнение данных о требованиях кредитора
        /// </summary>
        /// <param name="registryRow"></param>
        /// <returns></returns>
        public List<Требование_Тип> FillCreditorClaims(CreditorRegistryDataSet.CreditorRow registryRow)
        {
            // Loads every row linked to the claim result. Rows with a Group value are interest
            // entries; the rest are claims.
            var claimsResultInfo = ClaimDataLoader.LoadClaimData(registryRow.ClaimResultId);
            // Interest entries are grouped by ReferenceId3, which is matched to a claim's
            // Identifier after the loop; entries whose key matches no claim are never output.
            var percentsPairs = new Dictionary<Guid, List<Проценты_за_время_процедур_Тип>>();
            var claimModels = new List<Требование_Тип>();
            foreach (CreditorRegistryDataSet.CreditorRegistryRow claimRow in claimsResultInfo.Claim)
            {
                //проценты приходят отдельной позицией
                if (!claimRow.IsGroupNull())
                {
                    var percentModel = FillPercentInfo(claimRow);

                    if (percentsPairs.ContainsKey(claimRow.ReferenceId3))
                    {
                        percentsPairs[claimRow.ReferenceId3].Add(percentModel);
                    }
                    else
                    {
                        var percentList = new List<Проценты_за_время_процедур_Тип>();
                        percentList.Add(percentModel);
                        percentsPairs.Add(claimRow.ReferenceId3, percentList);
                    }
                }
                else
                {
                    var claimModel = new Требование_Тип();
                    claimModel.ClaimId = claimRow.Identifier;
                    // Queue and part come from the registry row, so every claim of one row gets
                    // the same label; for example, queue 10 part 4 gives "3.1".
                    claimModel.Queue = GetQueueNo(registryRow.QueueNo, registryRow.PartNo, false);
                    // Queues 41 to 44 record the inclusion under Внесено_за_реестр instead of
                    // Внесено.
                    var isClaimOutOfRegister = (registryRow.QueueNo >= 41 && registryRow.QueueNo <= 44);
                    claimModel.Registry = FillCreditorClaimRegister(claimRow, isClaimOutOfRegister);
                    // The date is filled only when the Reference column is non-null, formatted
                    // dd.MM.yyyy; otherwise it is an empty string.
                    claimModel.CreationDate = !claimRow.IsReferenceNull() ? claimRow.EndDate.ToString("dd.MM.yyyy") : string.Empty;
                    
                    // ClaimSum keeps its default when Status is null.
                    if (!claimRow.IsStatusNull())
                    {
                        claimModel.ClaimSum = claimRow.Fee2;
                    }
                    
                    claimModel.ObligationType = !claimRow.IsKindNull() ? claimRow.Title2 : string.Empty;
                    claimModel.Основания = FillCreditorClaimReasons(claimRow);
                    claimModel.ClaimHistories = FillCreditorClaimHistories(claimRow);
                    claimModel.Documents = FillCreditorClaimDocuments(claimRow);

                    // Pawns are loaded only for queue 3, 10 or 43 with part 1; otherwise
                    // ClaimPawns keeps its default.
                    if (CanHaveClaimPawns(registryRow.QueueNo, registryRow.PartNo))
                    {
                        claimModel.ClaimPawns = FillCreditorClaimPawns(claimRow);
                    }

                    claimModels.Add(claimModel);
                }
            }

            //проценты добавляются отдельными записями. поэтому заполняем в цикле в конце
            foreach (var claim in claimModels)
            {
                // Done after all rows are read, because an interest row can come before the claim
                // it belongs to.
                if (percentsPairs.ContainsKey(claim.ClaimId))
                {
                    var percents = percentsPairs[claim.ClaimId];
                    claim.PercentsWhileProcedure = percents.ToArray();
                }
            }

            return claimModels;
        }

        /// <summary>
        /// Examples: (3, 1) and (43, 1) return true; (3, 4) and (1, 1) return false.
        /// </summary>
        public bool CanHaveClaimPawns(int queue, int part)
        {
            switch (queue)
            {
                case 3:
                case 10:
                case 43:
                    if (part == 1)
                    {
                        return true;
                    }
                    break;
            }
            return false;
        }

        /// <summary>
        /// Заполнение документа реестра
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Реестр_Тип FillCreditorClaimRegister(CreditorRegistryDataSet.CreditorRegistryRow claimRow, bool isClaimOutOfRegister)
        {
            // Inclusion and exclusion are independent. A row with both Title and Ordinal set gets
            // both Внесено (or Внесено_за_реестр) and Исключено, and with neither set the register
            // stays empty.
            var register = new Реестр_Тип();

            if (!claimRow.IsTitleNull())
            {
                if (isClaimOutOfRegister)
                {
                    register.Внесено_за_реестр = new Реестр_документ_Тип();
                    register.Внесено_за_реестр.Дата = claimRow.StartDate2.ToString("dd.MM.yyyy");
                    register.Внесено_за_реестр.Основание = !claimRow.IsIndexNull() ? claimRow.Phone : string.Empty;
                }
                else
                {
                    register.Внесено = new Реестр_документ_Тип();
                    register.Внесено.Дата = claimRow.StartDate2.ToString("dd.MM.yyyy");
                    register.Внесено.Основание = !claimRow.IsIndexNull() ? claimRow.Phone : string.Empty;
                }
            }

            if (!claimRow.IsOrdinalNull())
            {
                register.Исключено = new Реестр_документ_Тип();
                register.Исключено.Дата = claimRow.Created.ToString("dd.MM.yyyy");
                register.Исключено.Основание = !claimRow.IsSerialNull() ? claimRow.Notes : string.Empty;
            }

            return register;
        }

        public Основания_Тип FillCreditorClaimReasons(CreditorRegistryDataSet.CreditorRegistryRow claimRow)
        {
            var reasons = new Основания_Тип();
            reasons.Текстом = !claimRow.IsIndexNull() ? claimRow.Phone : string.Empty;
            return reasons;
        }

        /// <summary>
        /// Заполнение истории погашения
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Погашение_Тип[] FillCreditorClaimHistories(CreditorRegistryDataSet.CreditorRegistryRow claimRow)
        {
            var histories = new List<Погашение_Тип>();

            // Produces one Погашение per payment row linked to the claim, in the order the rows
            // are returned.
            var claimPaymentInfo = LedgerRepository.LoadByGuid(claimRow.Identifier);
            foreach (CreditorRegistryDataSet.CreditorRow2 payment in claimPaymentInfo.Payment)
            {
                var paymentInfo = new Погашение_Тип();
                paymentInfo.Дата = !payment.IsColcNull() ? payment.ModifiedDate.ToString("dd.MM.yyyy") : string.Empty;
                paymentInfo.Основания = !payment.IsColbNull() ? payment.Name : string.Empty;

                // Сумма keeps its default when the amount column is null.
                if (!payment.IsColdNull())
                {
                    paymentInfo.Сумма = payment.Amount;
                }

                // A registry inclusion is added only when IsColCNull is false; its date comes from
                // CreatedDate.
                if (!payment.IsColCNull())
                {
                    paymentInfo.Реестр = new Реестр_Тип();
                    paymentInfo.Реестр.Внесено = new Реестр_документ_Тип();
                    paymentInfo.Реестр.Внесено.Дата = payment.CreatedDate.ToString("dd.MM.yyyy");
                    paymentInfo.Реестр.Внесено.Основание = payment.IsColDNull() ? null : payment.Code;
                }

                histories.Add(paymentInfo);
            }            

            return histories.ToArray();
        }

        /// <summary>
        /// Заполнение данных о залогах
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Залог_Тип[] FillCreditorClaimPawns(CreditorRegistryDataSet.CreditorRegistryRow claimRow)
        {
            var pawns = new List<Залог_Тип>();

            // Each pawn row gives a Залог_Тип whose constructor already sets a zero size, an empty
            // basis and an empty Предмет, so null columns leave those defaults in place.
            var claimPawnInfo = DataGateway.GetById(claimRow.Identifier);
            foreach (CreditorRegistryDataSet.CreditorAccountRow pawn in claimPawnInfo.Pawn)
            {
                var pawnInfo = new Залог_Тип();

                if (!pawn.IsColumn4Null())
                {
                    pawnInfo.Размер_залогового_обеспечения = pawn.Balance;
                }

                pawnInfo.Основания = !pawn.IsCodeNull() ? pawn.Code : string.Empty;                
                pawns.Add(pawnInfo);
            }



            return pawns.ToArray();
        }

        /// <summary>
        /// Заполнение документов на основании которых возникло требование
        /// </summary>
        /// <param name="claimRow"></param>
        /// <returns></returns>
        public Документ_Тип[] FillCreditorClaimDocuments(CreditorRegistryDataSet.CreditorRegistryRow claimRow)
        {
            var claimDocuments = new List<Документ_Тип>();

            // At most one document is produced, and only when Column52 is non-null. Its kind comes
            // from the first parent document's file type; without one, Вид stays null.
            if (!claimRow.IsColumn52Null())
            {
                var claimParentDocuments = CourtDocRepository.LoadDocumentsByKey(claimRow.RegistryId);
                var claimDocument = new Документ_Тип();
                claimDocument.Идентификатор = claimRow.RegistryId;

                if (claimParentDocuments.DataSource.Count > 0)
                {
                    claimDocument.Вид = FormatRegistry.GetFormatName(claimParentDocuments.DataSource[0].FileTypeId);
                }

                claimDocuments.Add(claimDocument);
            }

            return claimDocuments.ToArray();
        }

        /// <summary>
        /// Maps a registry queue and part to the written queue label; part 4 produces the ".1"
        /// variants. Examples: (1, any) gives "1", (3, 1) gives "3", (3, 4) gives "3.1", (43, 4)
        /// gives "3.1", (44, 1) gives "4", and any unlisted queue gives "3".
        /// </summary>
        private string GetQueueNo(int queue, int part, bool isBuilder)
        {
            switch (queue)
            {
                case 1:
                    return "1";
                case 2:
                    return "2";
                case 3:
                    return isBuilder ? part == 4 ? "4.1" : "4" : part == 4 ? "3.1" : "3";
                case 10:
                    return part == 4 ? "3.1" : "3";
                case 41:
                    return "1";
                case 42:
                    return "2";
                case 43:
                    return part == 4 ? "3.1" : "3";
                case 44:
                    return part == 4 ? "4.1" : "4";
                default:
                    return "3";
            }
        }

        /// <summary>
        /// Заполнить данные о процентах
        /// </summary>
        /// <param name="percentClaimRow"></param>
        /// <returns></returns>
        public Проценты_за_время_процедур_Тип FillPercentInfo(CreditorRegistryDataSet.CreditorRegistryRow percentClaimRow)
        {
            var percent = new Проценты_за_время_процедур_Тип();

            if (!percentClaimRow.IsZoneNull())
            {
                // The rate is scaled by 100 and truncated toward zero, so 0.125 becomes 12 and
                // 0.0999 becomes 9.
                percent.Rate = (int)(percentClaimRow.Rate * 100);
            }

            percent.Foundations = !percentClaimRow.IsIndexNull() ? percentClaimRow.Phone : string.Empty;

            if (!percentClaimRow.IsReferenceNull() && !percentClaimRow.IsTypeNull())
            {
                var accruePeriod = new Период_Тип();
                accruePeriod.Окончание = percentClaimRow.EndDate.ToString("dd.MM.yyyy");

                var days = 0;
                // days stays 0 when Code is empty or not an integer, since TryParse yields 0 on
                // failure, and then Начало equals Окончание. With Code "30", Начало is 30 days
                // before EndDate.
                if (!percentClaimRow.IsTypeNull() && percentClaimRow.Code != string.Empty)
                {
                    int.TryParse(percentClaimRow.Code, out days);
                }

                accruePeriod.Начало = percentClaimRow.EndDate.AddDays(-1 * days).ToString("dd.MM.yyyy");

                if (!string.IsNullOrEmpty(accruePeriod.Начало) && !string.IsNullOrEmpty(accruePeriod.Окончание))
                {
                    percent.AccrualPeriod = accruePeriod;
                }                
            }

            // A Реестр is always attached, even when neither inclusion nor exclusion applies, and
            // inclusion here always goes under Внесено.
            percent.Registry = new Реестр_Тип();

            if (!percentClaimRow.IsTitleNull())
            {
                percent.Registry.Внесено = new Реестр_документ_Тип();
                percent.Registry.Внесено.Дата = percentClaimRow.StartDate2.ToString("dd.MM.yyyy");
                percent.Registry.Внесено.Основание = !percentClaimRow.IsIndexNull() ? percentClaimRow.Phone : string.Empty;
            }

            if (!percentClaimRow.IsOrdinalNull())
            {
                percent.Registry.Исключено = new Реестр_документ_Тип();
                percent.Registry.Исключено.Дата = percentClaimRow.Created.ToString("dd.MM.yyyy");
                percent.Registry.Исключено.Основание = !percentClaimRow.IsSerialNull() ? percentClaimRow.Notes : string.Empty;
            }

            // Sum keeps its default when Status is null.
            if (!percentClaimRow.IsStatusNull())
            {
                percent.Sum = percentClaimRow.Fee2;
            }

            return percent;
        }

        #region validation

        /// <summary>
        /// Валидация построенного Xml
        /// </summary>
        /// <param name="xmlStream"></param>
        /// <param name="xmlData"></param>
        private void Validate(Stream xmlStream, Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип xmlData)
        {
            // A new validator per call, set to the schema for Phase.Created.
            var validatorErrors = new OperatingInfoXmlValidator();
            try
            {
                validatorErrors.Validate(xmlStream, Phase.Created);
            }
            catch (System.Xml.Schema.XmlSchemaException exception)
            {
                _log.Error("Некорректная XSD схема", exception);
                // Only problems in loading the schema are wrapped here; a ValidationException for
                // errors in the document itself passes through unchanged.
                throw new Exception("Некорректная XSD схема", exception);
            }
        }

        #endregion
    }
}
