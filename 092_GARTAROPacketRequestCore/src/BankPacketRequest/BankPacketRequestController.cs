/*
 * Builds, saves and records bank request packets for the current debtor, with the current manager
 * and procedure taken from the shared bridge. GetBankPacketRequestInfo gathers the debtor,
 * manager, procedure, spouses, main banks and main account into one model. GetRequestTemplate and
 * TemplateExists choose HTML templates by person type, procedure type and bank request type.
 * SaveDocumentAs renders the requests into files, appends passport copies to separate PDFs, and
 * sends usage statistics. CreateMailOut registers outgoing mail for sent requests, and the spouse
 * update methods write edits back through the spouse data store.
 */
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.UnionPacketRequest;
using GARTARO.PacketRequest.Data.Interfaces;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.SaveToPathDocument;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Runtime.Caching;
using System.Windows;
using System.Windows.Forms;
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Factory;
using Interop.Datamart;
using log4net;
using iTextSharp.text;
using iTextSharp.text.pdf;

namespace GARTARO.PacketRequest.Core.BankPacketRequest
{
    public class BankPacketRequestController : PacketRequestBaseController, IBankPacketRequestController
    {
        public BankPacketRequestController(IDebtorDAO<DebtorInfo> debtorDAO,
            IManagerDAO<ManagerInfo> managerDAO,
            IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO,
            ISpouseDAO<SpouseInfo> spouseDAO,
            ISpouseDAO<Spouse> debtorSpouseDAO,
            IDebtorAccountDAO<AccountRequisitesInfo> debtorAccountDAO,
            IRequestSettingsDAO<RequestSetting> requestSettingsDAO,
            IPacketRequestBridge bridge)
            : base(debtorDAO, managerDAO, managerProcedureDAO, bridge)
        {
            _spouseDAO = spouseDAO;
            _debtorSpouseDAO = debtorSpouseDAO;
            _debtorAccountDAO = debtorAccountDAO;
            _settingsDAO = requestSettingsDAO;
            // The template provider is created once per controller from the bridge's default HTML
            // template path. GetRequestTemplate and TemplateExists both query it, so a template
            // found by one is the one the other reports.
            _documentProvider = new BankTemplateProviderCreator().CreateTemplateProvider(_bridge.GetHtmlTemplatesDefaultPath(), "packetRequest");
        }

        #region Protected & Private Methods

        public override void CreateMailOut(RequestInfo[] requestInfos)
        {
            List<MailOutInfo> requestsMailOutInfo = new List<MailOutInfo>();
            // The request-setting lookup runs once, before the loop, so every mail-out in the
            // batch shares the same response-waiting rule.
            short isNeedWaitingMailOut = 3;
            var requestSetting = _settingsDAO.GetByRequestType(isNeedWaitingMailOut);
            foreach (RequestInfo info in requestInfos)
            {
                MailOutInfo mailOutInfo = new MailOutInfo();
                var requestTypeEnum = info.Type.GetRequestTypeEnum();
                // Requests of type Other are recorded as bank requests; every other type keeps its
                // own type.
                mailOutInfo.RequestType = (requestTypeEnum == RequestTypeEnum.Other)
                    ? RequestTypeEnum.BankRequest : requestTypeEnum;
                mailOutInfo.DocumentName = DocumentNameHelper.GetMailOutName(info, null);
                mailOutInfo.MailNumber = info.MailOutNumber;
                mailOutInfo.PacketRequestPersons = info.PersonList;
                mailOutInfo.MeasureReportType = MeasureReportType.None;
                mailOutInfo.ReportString = string.Empty;
                mailOutInfo.RecipientName = info.OrgInfo.Title;
                mailOutInfo.RecipientAddress = info.OrgInfo.Address;
                mailOutInfo.IncludeReport = info.Type.IsNeedShowInReport();
                mailOutInfo.SendDate = _bridge.DateTimeNow;

                // The response-waiting date is set only when a setting exists and its day count is
                // positive. For example, CalendarDays = 30 gives the send date plus 30 days; zero
                // or a missing setting leaves the date unset.
                if (requestSetting != null && requestSetting.CalendarDays > 0)
                {
                    mailOutInfo.ResponseWaitingDate = mailOutInfo.SendDate.AddDays(requestSetting.CalendarDays);
                }

                requestsMailOutInfo.Add(mailOutInfo);
            }

            // All mail-outs are handed to the bridge in one call, after the loop.
            _bridge.CreatePacketRequestMailOut(requestsMailOutInfo.ToArray());
        }

        public override string GetDefaultPath()
        {
            DebtorInfo debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            // The folder name comes from the current debtor's record, so the default path changes
            // from debtor to debtor.
            return _bridge.GetDefaultPath(DocumentNameHelper.GetBankRequestFolderName(debtor));
        }

        public override void PrintEnvelopes(OrganizationInfo[] orgInfoArray, int typeAddress = -1)
        {
            DebtorInfo debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            _bridge.PrintEnvelopes(debtor, orgInfoArray, typeAddress);
        }

        public override void SendStatistic(string markName)
        {
            switch (markName)
            {
                case PRINT_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.PrintBankPacketRequest);
                    break;
                case SAVE_AS_DOC_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.SaveAsDocBankPacketRequest);
                    break;
                case SAVE_AS_PDF_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.SaveAsPdfBankPacketRequest);
                    break;
                default:
                    // An unknown mark is only logged, and no statistic is sent for it.
                    _log.Error($"Метка \"{markName}\" отсутствует");
                    break;
            }
        }

        #endregion

        #region Public Methods

        public SpouseInfo EditSpouse(string spouseId)
        {
            // The spouse is read as a Spouse record for editing, but the result is read back as
            // SpouseInfo through the other DAO. This way the caller gets the saved state in the
            // view-model shape. When no spouse is found, nothing is edited or saved and null is
            // returned.
            Spouse spouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);

            if (spouse == null) return null;

            Spouse actualSpouse = _bridge.EditSpouse(spouse);
            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, actualSpouse);

            return _spouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
        }

        public BankPacketRequestInfo GetPacketRequestInfo() =>
            GetBankPacketRequestInfo(_bridge.ManagerId, _bridge.DebtorId, _bridge.ManProcId);

        internal BankPacketRequestInfo GetBankPacketRequestInfo(Guid managerId, Guid debtorId, Guid manProcId)
        {
            BankOrganizationInfo[] banks = _bridge.GetMainBanks().ToArray();

            // ShortTitle falls back to Title when empty, and either one goes through
            // ReplaceAbbreviation. The bank objects in the array are changed in place, so
            // MainBanks holds the replaced names.
            foreach (BankOrganizationInfo bank in banks)
                bank.ShortTitle = (String.IsNullOrEmpty(bank.ShortTitle) ? BankNameHelper.ReplaceAbbreviation(bank.Title) : BankNameHelper.ReplaceAbbreviation(bank.ShortTitle));

            var info = new BankPacketRequestInfo
            {
                Debtor = _debtorDAO.GetDebtorById(debtorId) ?? new DebtorInfo(),
                ManagerProcedure = _managerProcedureDAO.GetManagerProcedureById(manProcId) ?? new ManagerProcedureInfo(),
                Manager = _managerDAO.GetManagerById(managerId) ?? new ManagerInfo(),
                Settings = _bridge.GetSettings() ?? new PacketRequestSettings(),
                MailOutInfo = _bridge.GetLastMailOutInfo(),
                IsEmptyHeader = _bridge.GetIsEmptyHeader(managerId),
                MainBanks = banks,
                MainAccount = _debtorAccountDAO.GetMainAccountByDebtorId(debtorId)
            };

            // With no stored main account, a fallback is built from the debtor's nominative name
            // and INN, so templates still get receiver details.
            if (info.MainAccount == null)
                info.MainAccount = new AccountRequisitesInfo() { ReceiverName = info.Debtor.FullNames.Nominative, INN = info.Debtor.INN };

            var spouses = _spouseDAO.GetDebtorSpouses(debtorId);

            // The spouse filter applies only when the declaration date parses. Otherwise all
            // spouses are kept and StartPeriodDate stays unset.
            if (DateTime.TryParse(info.ManagerProcedure.DeclarationDate, out var date))
            {
                // The window starts three years before the declaration date. A spouse with no
                // dated divorce certificate is always kept. A divorce dated two years before the
                // declaration is kept, and one dated four years before is dropped.
                var startPeriod = date.AddYears(-3);
                info.StartPeriodDate = startPeriod;
                spouses = spouses.Where(t =>
                    t.DivorceCertificate?.Date == null || (t.DivorceCertificate.Date >= startPeriod));
            }

            info.Spouses = spouses.ToArray();
            // FillAdresses changes the address objects inside info in place; its return value is
            // not needed here.
            FillAdresses(info);

            // A manager email stored on the procedure takes priority over the one on the manager
            // record.
            if (!string.IsNullOrWhiteSpace(info.ManagerProcedure.ManagerEmail))
                info.Manager.Email = info.ManagerProcedure.ManagerEmail;

            // The SRO full and short names are replaced with declension sets built from their
            // nominative forms.
            info.Manager.Sro.FullNames = _bridge.GetSroDeclension(info.Manager.Sro.FullNames.Nominative);
            info.Manager.Sro.ShortNames = _bridge.GetSroDeclension(info.Manager.Sro.ShortNames.Nominative);

            info.MailOutInfo.MailOutMask = _managerProcedureDAO.GetMailOutMask(manProcId);
            // The date is formatted with the current culture's short date pattern.
            info.NowDate = _bridge.DateTimeNow.ToShortDateString();
            return info;
        }
        private BankPacketRequestInfo FillAdresses(BankPacketRequestInfo info)
        {
            _bridge.FillFullAddress(info.Debtor.JuridicalAddress);
            _bridge.FillFullAddress(info.Debtor.PostAddress);
            _bridge.FillFullAddress(info.Manager.JuridicalAddress);
            _bridge.FillFullAddress(info.Manager.HomeAddress);

            return info;
        }

        public IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null) =>
            _bridge.GetSubdivisionByQuery(query, code);

        public void UpdateDebtor(DebtorInfo debtor) =>
            _debtorDAO.UpdateDebtor(_bridge.DebtorId, debtor);

        public void UpdateSpouseAddress(string spouseId, AddressModel addressModel)
        {
            Spouse spouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);

            if (spouse == null) return;

            // The values are copied field by field from the address model into the stored spouse
            // address. Only these five fields are changed.
            spouse.Address.PostIndex = addressModel.индекс;
            spouse.Address.Region = addressModel.субъект.text;

            // The region code is overwritten only when the model's id parses as an integer;
            // otherwise the stored code stays as it was.
            if (int.TryParse(addressModel.субъект.id, out var regionCode))
                spouse.Address.RegionCode = regionCode;

            spouse.Address.City = addressModel.город.text;
            spouse.Address.AAddress = addressModel.улица.text;

            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, spouse);
        }

        public void UpdateSpousePassport(string spouseId, PassportInfo passportModel)
        {
            Spouse spouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);

            if (spouse == null) return;

            spouse.Passport.Series = passportModel.Serial;
            spouse.Passport.Number = passportModel.Number;
            spouse.Passport.Code = passportModel.GivenCode;
            spouse.Passport.Given = passportModel.GivenBy;
            // A missing issue date is stored as an empty string. Otherwise the date is stored in
            // the current culture's short date format.
            spouse.Passport.Date = passportModel.GivenDate?.ToShortDateString() ?? string.Empty;

            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, spouse);
        }

        public void UpdateSpouseDeathInfo(string spouseId, SpouseInfo spouseInfo)
        {
            Spouse spouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);

            if (spouse == null) return;

            // The divorce date is copied only when the incoming data has a certificate, and a
            // certificate object is created first if the spouse has none. Incoming data without a
            // certificate leaves the stored one untouched.
            if (spouseInfo.DivorceCertificate != null)
            {
                if (spouse.DivorceCert == null)
                {
                    spouse.DivorceCert = new OBVEVO.Domain.PassportDocument.CertificateInfo(OBVEVO.Domain.PassportDocument.CertificateType.Divorce);
                }
                spouse.DivorceCert.Date = spouseInfo.DivorceCertificate.Date;
            }

            // Death data is always overwritten, even when the incoming value is null.
            spouse.DeathDataEntry = spouseInfo.DeathInfo;

            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, spouse);
        }

        public IEnumerable<BankOrganizationInfo> FindBankFromDb(string query) =>
            _bridge.FindBankFromDb(query);

        public IEnumerable<BankOrganizationInfo> FindBankFromRbnk(string query) =>
            _bridge.FindBankFromRbnk(query);

        #endregion

        #region BasePacketRequestController

        public override string GetRequestTemplate(RequestInfo requestInfo, string procType = "")
        {
            // With no procedure type given, it is taken from the current procedure's nominative
            // declension, lowercased. If any link in that chain is null, the procedure folder
            // becomes None.
            if (string.IsNullOrEmpty(procType))
            {
                var procInfo = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);

                procType = procInfo?.ProcedureTypeDeclension?.Nominative?.ToLower();
            }

            var condition = new BankCondition
            {
                PersonTypeFolder = TemplateConditionHelper.GetPersonTypeByRequest(requestInfo),
                ProcedureTypeFolder = procType != null ? TemplateConditionHelper.GetProcTypeFolder(procType) : ProcedureTypeFolder.None,
                BankRequestType = requestInfo.Type != null ? TemplateConditionHelper.GetBankRequestType(requestInfo.Type) : BankRequestType.None
            };

            return _documentProvider.GetBody(condition);
        }

        public override bool TemplateExists(PersonInfo person, string requestType, string procType = "")
        {
            if (string.IsNullOrEmpty(procType))
            {
                var procInfo = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);

                procType = procInfo?.ProcedureTypeDeclension?.Nominative?.ToLower();
            }

            var condition = new BankCondition()
            {
                PersonTypeFolder = TemplateConditionHelper.GetPersonTypeByPerson(person),
                ProcedureTypeFolder = procType != null ? TemplateConditionHelper.GetProcTypeFolder(procType) : ProcedureTypeFolder.None,
                BankRequestType = requestType != null ? TemplateConditionHelper.GetBankRequestType(requestType) : BankRequestType.None
            };

            return _documentProvider.IsAvailable(condition);
        }

        public override bool SaveDocumentAs(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null)
        {
            bool isSuccess = true;
            try
            {
                // DocumentNameHelper keeps the date in static state. It must be set before any
                // names are generated, so all files in one save share the bridge's current time.
                DocumentNameHelper.DateTimeNow = _bridge.DateTimeNow;
                DocumentNameHelper.PrepareFolderPath(saveToPathInfo);

                generationLogCallback?.Invoke("Формируем html файлы...");
                var currentProcName = DocumentNameHelper.GetShortProcedureName(_managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId));
                // This maps each output file name to its rendered HTML content. The result depends
                // on the saveToPathInfo options, such as saving everything as one file.
                var docFileNameToContent = DocumentNameHelper.GetDocFileNameToContent(debtor, requestsInfoArray, saveToPathInfo, currentProcName, headerForWord, styles);

                // The saved file paths are returned so that attachments and the Explorer selection
                // can use them. A null result means the save failed.
                var savedDocuments = SaveDocuments(docFileNameToContent, saveToPathInfo.PathToSave, saveToPathInfo.Extension, saveToPathInfo.SaveAsOne, settings.IsAttachManagerSign, generationLogCallback);
                // ProcessAttachments runs before the null check because it returns early on null
                // itself.
                ProcessAttachments(savedDocuments, saveToPathInfo, settings, generationLogCallback);

                // A failed save that throws no exception still makes the method return false.
                if (savedDocuments == null) return false;

                // Passport-copy statistics are sent only for separate PDF files, which is the same
                // case in which ProcessAttachments appends the copies.
                if (saveToPathInfo.Extension != null && saveToPathInfo.Extension.ToUpper() == "PDF" && !saveToPathInfo.SaveAsOne)
                {
                    if (settings.IsAttachDebtorPassportCopy)
                    {
                        var docPath = _bridge.GetDebtorPassportPath();
                        _bridge.SendStatisticToDatamart(DMStatisticSections.BankPacketRequestSaveDocumentWithDebtorPassportCopy);
                    }
                    if (settings.IsAttachManagerPassportCopy)
                    {
                        var docPath = _bridge.GetManagerPassportPath();
                        _bridge.SendStatisticToDatamart(DMStatisticSections.BankPacketRequestSaveDocumentWithManagerPassportCopy);
                    }
                }

                //открыть папку после завершения
                if (saveToPathInfo.OpenAfterSave)
                {
                    // savedDocuments is non-null here because of the earlier return. Explorer
                    // opens with the last saved file selected.
                    Process.Start("explorer.exe", "/select, \"" + savedDocuments.Last() + "\"");
                }
            }
            catch (Exception ex)
            {
                // Any exception during generation is shown to the user through the bridge and
                // logged with the output extension, and the method returns false instead of
                // throwing.
                isSuccess = false;
                _bridge.Alert_ErrorMessage(ex);
                _log.Error($"Возникла ошибка при формировании запросов по банкам в {saveToPathInfo.Extension?.ToLower()}", ex);
            }
            return isSuccess;
        }
        /// <summary>
        /// Appends the passport copies the settings ask for to every request saved as a separate PDF;
        /// other outputs, and a failed save (null), get none.
        /// </summary>
        private void ProcessAttachments(IEnumerable<string> savedDocuments, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, Action<string> generationLogCallback)
        {
            if (savedDocuments == null || saveToPathInfo.SaveAsOne || saveToPathInfo.Extension?.ToUpper() != "PDF")
                return;
            if (settings.IsAttachDebtorPassportCopy)
                AttachDocumentToPdfs(savedDocuments, _bridge.GetDebtorPassportPath, "копии паспорта должника", false, null, generationLogCallback);
            if (settings.IsAttachManagerPassportCopy)
                AttachDocumentToPdfs(savedDocuments, _bridge.GetManagerPassportPath, "копии паспорта управляющего", false, null, generationLogCallback);
        }
        #endregion

        #region Fields

        private readonly ILog _log = LogManager.GetLogger(typeof(BankPacketRequestController));
        private readonly ISpouseDAO<SpouseInfo> _spouseDAO;
        private readonly ISpouseDAO<Spouse> _debtorSpouseDAO;
        private readonly IDebtorAccountDAO<AccountRequisitesInfo> _debtorAccountDAO;
        private readonly IRequestSettingsDAO<RequestSetting> _settingsDAO;
        /// <summary>
        /// This template provider serves only bank conditions and is built in the constructor.
        /// </summary>
        private readonly IPacketRequestProvider<BankCondition> _documentProvider;

        #endregion
    }
}
