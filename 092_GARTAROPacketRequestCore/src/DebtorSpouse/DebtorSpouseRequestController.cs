/*
 * Serves the debtor-and-spouse packet request screen: it loads the debtor, spouses, manager and
 * procedure through the DAOs, and passes printing, saving, mail-out, contact, dialog and
 * statistics work to the bridge. Each action reads the current debtor, manager and procedure ids
 * from the bridge at call time, so it acts on whatever the bridge holds at that moment. Document
 * bodies come from the requests themselves. DocumentContentHelper wraps them into HTML,
 * DocumentNameHelper builds file and mail-out names, and AboutWhoRequestHelper decides which
 * people a request concerns, which selects the measure text wording.
 */
using GARTARO.PacketRequest.Core.DebtorSpouse;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.MeasuresText;
using GARTARO.PacketRequest.Data.Interfaces;
using log4net;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.SaveToPathDocument;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace GARTARO.PacketRequest.Core.DebtorSpouse
{
    public class DebtorSpouseRequestController : IPacketRequestController<DebtorSpousePacketRequestInfo, DebtorSpouseRequestSettings>
    {
        private readonly IDebtorDAO<DebtorInfo> _debtorDAO;
        private readonly IManagerDAO<ManagerInfo> _managerDAO;
        private readonly IManagerProcedureDAO<ManagerProcedureInfo> _managerProcedureDAO;
        private readonly ISpouseDAO<SpouseInfo> _spouseDAO;
        private readonly IPacketRequestBridge<DebtorSpouseRequestSettings> _bridge;
        private readonly IDebtorSpouseStatisticCollector _statisticCollector;
        private readonly ILog _log = LogManager.GetLogger(typeof(DebtorSpouseRequestController));

        /// <summary>
        /// These are the mark names SendStatistic accepts; a caller must pass exactly one of these
        /// strings, with matching case, to reach the collector.
        /// </summary>
        private const string PRINT_MARK = "SendPrintMark";
        private const string SAVE_AS_DOC_MARK = "SendSaveAsDocMark";
        private const string SAVE_AS_PDF_MARK = "SendSaveAsPdfMark";
        private const string PERSON_LIST_FOCUSED_MARK = "SendPersonListFocusedMark";

        public DebtorSpouseRequestController(
            IDebtorDAO<DebtorInfo> debtorDAO,
            IManagerDAO<ManagerInfo> managerDAO,
            IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO,
            ISpouseDAO<SpouseInfo> spouseDAO,
            IPacketRequestBridge<DebtorSpouseRequestSettings> bridge,
            IDebtorSpouseStatisticCollector statisticCollector)
        {
            _debtorDAO = debtorDAO;
            _managerDAO = managerDAO;
            _managerProcedureDAO = managerProcedureDAO;
            _spouseDAO = spouseDAO;
            _bridge = bridge;
            _statisticCollector = statisticCollector;
        }

        public void OpenProcedureDocCopy()
        {
            var managerProc = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);
            // A procedure without a start date opens nothing and reports nothing back to the
            // caller.
            if (managerProc.StartDate == null)
                return;

            _bridge.OpenProcedureDocCopy(managerProc.OpenProcedureDocCopyId, managerProc.StartDate);
        }
        public void OpenRegulationContactInstruction()
        {
            _bridge.OpenRegulationContactInstruction();
        }
        public void SendStatistic(string markName)
        {
            // Each known mark maps to one collector call. An unknown name is logged as an error
            // and otherwise ignored, so no exception reaches the caller.
            switch (markName)
            {
                case PRINT_MARK:
                    _statisticCollector.SendPrintMark();
                    break;
                case SAVE_AS_DOC_MARK:
                    _statisticCollector.SendSaveAsDocMark();
                    break;
                case SAVE_AS_PDF_MARK:
                    _statisticCollector.SendSaveAsPdfMark();
                    break;
                case PERSON_LIST_FOCUSED_MARK:
                    _statisticCollector.SendPersonListFocusedMark();
                    break;
                default:
                    _log.Error($"Метка \"{markName}\" отсутствует");
                    break;
            }
        }

        /// <summary>
        /// Builds one MailOutInfo per request, in request order, and hands the whole array to the
        /// bridge in a single call; an empty input still reaches the bridge as an empty array.
        /// </summary>
        public void CreateMailOut(RequestInfo[] requestInfos)
        {
            // The debtor is loaded once, and its Sex feeds the bridge-generated measure text for
            // every request.
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            var mailOutInfos = new List<MailOutInfo>();
            foreach (var requestInfo in requestInfos)
            {
                var mailOutInfo = new MailOutInfo();
                mailOutInfo.RequestType = RequestTypeHelper.GetRequestTypeEnum(requestInfo.Type);
                // A fresh summary is made for each request, so people named in one request do not
                // change the wording of another.
                var aboutWhoRequest = AboutWhoRequestHelper.GetAboutWhoRequest(requestInfo);
                mailOutInfo.DocumentName = DocumentNameHelper.GetMailOutName(requestInfo);
                mailOutInfo.MailNumber = requestInfo.MailOutNumber;
                mailOutInfo.PacketRequestPersons = requestInfo.PersonList;
                // Measure stays when the request names neither a current nor a former spouse.
                // Otherwise the first matching branch wins: for example, debtor plus current
                // spouse plus ex-spouse gives MeasureToDebtorAndCurrentSpouseAndExSpouse, while a
                // current spouse without the debtor gives MeasureToCurrentSpouse.
                var measureReportType = MeasureReportType.Measure;
                if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasCurrentSpouse && aboutWhoRequest.HasExSpouse)
                    measureReportType = MeasureReportType.MeasureToDebtorAndCurrentSpouseAndExSpouse;
                else if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasExSpouse)
                    measureReportType = MeasureReportType.MeasureToDebtorAndExSpouse;
                else if (aboutWhoRequest.HasDebtor && aboutWhoRequest.HasCurrentSpouse)
                    measureReportType = MeasureReportType.MeasureToDebtorAndCurrentSpouse;
                else if (!aboutWhoRequest.HasDebtor && aboutWhoRequest.HasExSpouse)
                    measureReportType = MeasureReportType.MeasureToExSpouse;
                else if (!aboutWhoRequest.HasDebtor && aboutWhoRequest.HasCurrentSpouse)
                    measureReportType = MeasureReportType.MeasureToCurrentSpouse;

                mailOutInfo.MeasureReportType = measureReportType;
                // This relies on the declaration order of MeasureReportType. Values ordered before
                // MeasureToExSpouse, and MeasureToExSpouse with a single former spouse, get text
                // from the bridge using the debtor's Sex. The rest go to a builder chosen by
                // request type, which receives the whole summary and the first spouse's Sex.
                if (measureReportType < MeasureReportType.MeasureToExSpouse ||
                    (measureReportType == MeasureReportType.MeasureToExSpouse && !aboutWhoRequest.HasMoreThenOneExSpouse))
                {
                    mailOutInfo.ReportString = _bridge.GetMeasureText(
                        mailOutInfo.RequestType,
                        requestInfo.OrgInfo.Title,
                        mailOutInfo.DocumentName,
                        measureReportType,
                        debtor.Sex);
                }
                else
                {
                    // The factory picks a builder from the request type. The builder gets the full
                    // summary, including whether there are several former spouses, rather than a
                    // single report type.
                    var packetRequestMeasureBuilder = MeasureBuilderFactory.BuildPacketRequestMeasureBuilder(mailOutInfo.RequestType);
                    mailOutInfo.ReportString = packetRequestMeasureBuilder.GetMeasureText(
                        requestInfo.OrgInfo.Title,
                        aboutWhoRequest,
                        aboutWhoRequest.FirstSpouse.Sex);
                }
                mailOutInfo.RecipientName = requestInfo.OrgInfo.Title;
                mailOutInfo.RecipientAddress = requestInfo.OrgInfo.Address;
                // IncludeReport depends on the request type alone, not on the people named in the
                // request.
                mailOutInfo.IncludeReport = RequestTypeHelper.IsNeedShowInReport(requestInfo.Type);
                mailOutInfo.SendDate = DateTime.Now;
                mailOutInfos.Add(mailOutInfo);
            }

            _bridge.CreatePacketRequestMailOut(mailOutInfos.ToArray());
        }
        /// <summary>
        /// The debtor and manager are loaded fresh for the ids the bridge currently holds;
        /// sendAllowed is passed through unchanged.
        /// </summary>
        public void CreateRegulationContact(RequestInfo requestInfo, bool sendAllowed = true)
        {
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            var manager = _managerDAO.GetManagerById(_bridge.ManagerId);
            _bridge.CreateRegulationContact(requestInfo, debtor, manager, sendAllowed);
        }
        /// <summary>
        /// The bridge receives a folder name built from the debtor's short name by
        /// GetRequestFolderName.
        /// </summary>
        public string GetDefaultPath()
        {
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            return _bridge.GetDefaultPath(debtor.GetRequestFolderName());
        }
        public string GetKO(string personData)
        {
            return _bridge.GetKO(personData);
        }
        public DebtorSpousePacketRequestInfo GetPacketRequestInfo()
        {
            return GetPacketRequestInfo(_bridge.ManagerId, _bridge.DebtorId, _bridge.ManProcId);
        }
        public string GetSearchOptions()
        {
            return _bridge.GetSearchOptions();
        }
        public void OpenFolder(string folderName)
        {
            // Forward slashes become backslashes and surrounding spaces are removed before the
            // existence check, so a path typed with / still resolves on Windows.
            folderName = folderName.Replace("/", @"\").Trim();
            if (!Directory.Exists(folderName))
            {
                // The alert runs on a thread-pool task that is not awaited, so OpenFolder returns
                // at once without waiting for the message.
                Task.Run(() =>
                {
                    _bridge.ShowAlert(
                        "Заданная директория не существует! Директория будет создана при генерации. " +
                        "Вы можете выбрать существующую директорию в ручном режиме!");
                });
            }
            else
            {
                // An existing folder path is passed to Process.Start, which opens it through the
                // shell.
                Process.Start(folderName);
            }
        }
        public string OpenFolderDialog(string folderName)
        {
            // A null or empty name falls back to the debtor's default request folder; a
            // whitespace-only name is passed through as it is.
            if (string.IsNullOrEmpty(folderName))
                folderName = GetDefaultPath();
            return _bridge.OpenFolderDialog(folderName);
        }
        public bool PrintDocument(
            DebtorInfo debtor,
            RequestInfo[] requestsInfoArray,
            DebtorSpouseRequestSettings settings,
            string headerForWord,
            string styles,
            Action<string> generationLogCallback = null)
        {
            generationLogCallback?.Invoke("Начинаем формировать html файл для печати...");
            // All request documents are joined into one HTML file with page breaks between them,
            // so the bridge receives a single name and content pair.
            var documentContent = DocumentContentHelper.GenerateManyAsOne(requestsInfoArray.Select(t => t.Document), headerForWord, styles);
            // A random name from Path.GetRandomFileName serves as the key; nothing is written to
            // disk at this point.
            var fileName = Path.GetRandomFileName();

            return _bridge.PrintDocuments(new KeyValuePair<string, string>(fileName, documentContent), settings, generationLogCallback);
        }
        public void PrintEnvelopes(OrganizationInfo[] orgInfoArray, int typeAddress = -1)
        {
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            _bridge.PrintEnvelopes(debtor, orgInfoArray, typeAddress);
        }
        public bool SaveDocumentAs(
            DebtorInfo debtor,
            RequestInfo[] requestsInfoArray,
            SaveToPathInfo saveToPathInfo,
            DebtorSpouseRequestSettings settings,
            string headerForWord,
            string styles,
            Action<string> generationLogCallback = null)
        {
            // This runs first so that an empty path throws before any other work. It also means
            // the name collision checks later test the normalized PathToSave against the disk.
            DocumentNameHelper.PrepareFolderPath(saveToPathInfo);

            generationLogCallback?.Invoke("Начинаем формировать html файлы...");
            // The procedure's short name, its initials, becomes part of each file name; a missing
            // procedure gives null, and that part is left out.
            var managerProcedureInfo = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);
            var shortProcedureName = DocumentNameHelper.GetShortProcedureName(managerProcedureInfo);
            var fileDocNameContentDictionary = DocumentNameHelper.GetDocFileNameToContent(debtor, requestsInfoArray, saveToPathInfo, shortProcedureName, headerForWord, styles);
            generationLogCallback?.Invoke("Сформировали html файлы...");
            return _bridge.SaveDocuments(fileDocNameContentDictionary, saveToPathInfo, settings, generationLogCallback);
        }
        public void SaveSettings(DebtorSpouseRequestSettings settings)
        {
            _bridge.SaveSettings(settings);
        }
        public string SearchContacts(string inputText, bool isPerson = false)
        {
            return _bridge.SearchContacts(inputText, isPerson);
        }
        public void ShowAlert(string message)
        {
            _bridge.ShowAlert(message);
        }
        public bool ShowYesNo(string message)
        {
            return _bridge.ShowYesNo(message);
        }

        internal DebtorSpousePacketRequestInfo GetPacketRequestInfo(Guid managerId, Guid debtorId, Guid manProcId)
        {
            // Every part is loaded by the given ids; the settings and the last mail-out come from
            // the bridge.
            var packetInfo = new DebtorSpousePacketRequestInfo
            {
                Debtor = _debtorDAO.GetDebtorById(debtorId),
                Spouses = _spouseDAO.GetDebtorSpouses(debtorId).ToArray(),
                ManagerProcedure = _managerProcedureDAO.GetManagerProcedureById(manProcId),
                Manager = _managerDAO.GetManagerById(managerId),
                Settings = _bridge.GetSettings(),
                MailOutInfo = _bridge.GetLastMailOutInfo()
            };

            // FillAdresses completes four address objects in place and returns the same instance.
            var debtorSpouseInfo = FillAdresses(packetInfo);

            // A non-blank manager email stored on the procedure overrides the manager's own email
            // for this packet.
            if (!string.IsNullOrWhiteSpace(debtorSpouseInfo.ManagerProcedure.ManagerEmail))
                debtorSpouseInfo.Manager.Email = debtorSpouseInfo.ManagerProcedure.ManagerEmail;

            // Both SRO name sets are replaced by declensions the bridge derives from their
            // nominative form alone.
            debtorSpouseInfo.Manager.Sro.FullNames = _bridge.GetSroDeclension(debtorSpouseInfo.Manager.Sro.FullNames.Nominative);
            debtorSpouseInfo.Manager.Sro.ShortNames = _bridge.GetSroDeclension(debtorSpouseInfo.Manager.Sro.ShortNames.Nominative);
            debtorSpouseInfo.MailOutInfo.MailOutMask = _managerProcedureDAO.GetMailOutMask(manProcId);
            debtorSpouseInfo.NowDate = DateTime.Now.ToShortDateString();
            return debtorSpouseInfo;
        }

        /// <summary>
        /// Only the debtor's juridical and postal addresses and the manager's juridical and home
        /// addresses are completed; spouse addresses stay as loaded.
        /// </summary>
        private DebtorSpousePacketRequestInfo FillAdresses(DebtorSpousePacketRequestInfo info)
        {
            _bridge.FillFullAddress(info.Debtor.JuridicalAddress);
            _bridge.FillFullAddress(info.Debtor.PostAddress);
            _bridge.FillFullAddress(info.Manager.JuridicalAddress);
            _bridge.FillFullAddress(info.Manager.HomeAddress);
            return info;
        }
    }
}
