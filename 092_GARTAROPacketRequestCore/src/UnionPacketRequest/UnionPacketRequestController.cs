/*
 * Builds and sends packet requests to organisations about a debtor and the debtor's family, and
 * edits the family data those requests use. Most calls read the current debtor, manager and
 * procedure through the DAOs, using identifiers held by the shared bridge, and hand the rest of
 * the work to that bridge. For outgoing mail, each request becomes one mail per receiver, or one
 * mail addressed to the debtor for debtor-type requests, with a measure type and report text
 * chosen from who the request concerns. The RPSS path saves PDFs, asks for a signing certificate,
 * signs the files, creates remote mails and records only the mails that got an RPSS id, deleting
 * the generated files on any failure. PDF attachment methods merge court act and spouse
 * certificate scans into temporary copies of the generated PDFs and report merge failures once per
 * attachment kind.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GARTARO.Documents.Core;
using GARTARO.Documents.Domain;
using GARTARO.Documents.Factory;
using GARTARO.PacketRequest.Core.Interfaces;
using GARTARO.PacketRequest.Core.MeasuresText;
using GARTARO.PacketRequest.Data.Interfaces;
using GARTARO.PacketRequest.Forms.Interfaces;
using Interop.Datamart;
using iTextSharp.text.pdf;
using log4net;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.SaveToPathDocument;

namespace GARTARO.PacketRequest.Core.UnionPacketRequest
{
    /// <summary>
    /// Регуляторы Единого бланка заявки
    /// </summary>
    public class UnionPacketRequestController : PacketRequestBaseController, IUnionPacketRequestController
    {
        #region Закрытые переменные

        /// <summary>
        /// Logger used by SendStatistic to record statistic marks it does not recognise.
        /// </summary>
        private readonly ILog _log = LogManager.GetLogger(typeof(UnionPacketRequestController));

        /// <summary>
        /// Sliding lifetime of a cached contact search result: each read of the entry restarts the
        /// 30 second window, so a query repeated more often than that keeps its entry.
        /// </summary>
        private readonly TimeSpan MIMELIO_LIFE_TIME = TimeSpan.FromSeconds(30);

        /// <summary>
        /// Statistic mark names that SendStatistic accepts in addition to the marks inherited from
        /// the base controller.
        /// </summary>
        private const string SELECT_CHILDREN_MARK = "SelectChildrenMark";

        private const string TWO_REQUEST_ADDRESS = "TwoRequestAddress";

        private const string TWO_REQUEST_ADDRESS_AND_ADD_TO_TEXT = "TwoRequestAddressAndAddToText";

        private const string CLICK_SEND_RPSS = "ClickSendRPSS";

        /// <summary>
        /// Name passed to the MemoryCache that holds contact search results.
        /// </summary>
        private const string MIMELIO_CACHE_NAME = "MIMELIO_CACHE";

        /// <summary>
        /// Extension appended to a generated document path to form its signature file path, for
        /// example "a.pdf" gives "a.pdf.sig".
        /// </summary>
        private const string SIGN_EXT = "sig";

        /// <summary>
        /// Spouse data in the SpouseInfo form, used for reading spouse lists and for returning an
        /// edited spouse.
        /// </summary>
        private readonly ISpouseDAO<SpouseInfo> _spouseDAO;

        /// <summary>
        /// Spouse data in the stored Spouse form, used for reading and writing single spouse
        /// records.
        /// </summary>
        private readonly ISpouseDAO<Spouse> _debtorSpouseDAO;

        private readonly IRelativePersonDAO<ChildInfo> _childPersonDAO;

        /// <summary>
        /// Per request type settings; CalendarDays from here sets the response waiting date of each
        /// mail.
        /// </summary>
        private readonly IRequestSettingsDAO<RequestSetting> _settingsDAO;

        /// <summary>
        /// Template provider for request bodies, built once in the constructor and queried by
        /// GetRequestTemplate and TemplateExists.
        /// </summary>
        private readonly IPacketRequestProvider<RegulationOrgCondition> _documentProvider;

        #endregion

        #region Конструктор

        /// <summary>
        /// Инициализация переменных
        /// </summary>
        /// <param name="debtorDAO"></param>
        /// <param name="managerDAO"></param>
        /// <param name="managerProcedureDAO"></param>
        /// <param name="spouseDAO"></param>
        /// <param name="debtorSpouseDAO"></param>
        /// <param name="childPersonDAO"></param>
        /// <param name="requestSettingsDAO"></param>
        /// <param name="bridge"></param>
        public UnionPacketRequestController(
            IDebtorDAO<DebtorInfo> debtorDAO,
            IManagerDAO<ManagerInfo> managerDAO,
            IManagerProcedureDAO<ManagerProcedureInfo> managerProcedureDAO,
            ISpouseDAO<SpouseInfo> spouseDAO,
            ISpouseDAO<Spouse> debtorSpouseDAO,
            IRelativePersonDAO<ChildInfo> childPersonDAO,
            IRequestSettingsDAO<RequestSetting> requestSettingsDAO,
            IPacketRequestBridge bridge)
            : base(debtorDAO, managerDAO, managerProcedureDAO, bridge)
        {
            // The base constructor has already stored the debtor, manager, procedure DAOs and the
            // bridge; only the family and settings DAOs are stored here.
            _spouseDAO = spouseDAO;
            _debtorSpouseDAO = debtorSpouseDAO;
            _settingsDAO = requestSettingsDAO;
            _childPersonDAO = childPersonDAO;

            // Uses _bridge, so it relies on the base constructor having assigned it first; the
            // template root is the bridge's default HTML template path with the "packetRequest"
            // section.
            _documentProvider =
                new RegulationOrgTemplateProviderCreator().
                    CreateTemplateProvider(_bridge.GetHtmlTemplatesDefaultPath(), "packetRequest");
        }

        #endregion

        /// <summary>
        /// Builds every mail first and then passes them to the bridge in one array, so the lazy
        /// sequence below is fully run before anything is recorded.
        /// </summary>
        public override void CreateMailOut(RequestInfo[] requestInfos)
        {
            _bridge.CreatePacketRequestMailOut(GetMailOutInfo(requestInfos).ToArray());
        }

        #region Приватные методы

        /// <summary>
        /// Lazy iterator: the debtor is loaded only when enumeration starts, and each yielded mail
        /// comes from the three-argument overload.
        /// </summary>
        private IEnumerable<MailOutInfo> GetMailOutInfo(RequestInfo[] requestInfos)
        {
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            foreach (var requestInfo in requestInfos)
            {
                // Debtor-type requests get a receiver built from the debtor's own names, INN and
                // juridical address, marked as a person.
                if (requestInfo.Type.GetRequestTypeEnum() == RequestTypeEnum.Debtor)
                {
                    // For a request to the debtor the debtor is the receiver, so exactly one mail
                    // is made and requestInfo.Receivers is ignored. Other request types get one
                    // mail per receiver.
                    var orgInfo = new OrganizationInfo
                    {
                        Title = debtor.FullNames.Nominative,
                        ShortTitle = debtor.ShortNames.Nominative,
                        INN = debtor.INN,
                        IsPerson = true,
                        Address = debtor.JuridicalAddress.полныйАдрес,
                    };
                    yield return GetMailOutInfo(requestInfo, new ReceiverInfo {OrgInfo = orgInfo}, debtor);
                }
                else
                {
                    // An empty receiver list yields no mail for that request.
                    foreach (var receiver in requestInfo.Receivers)
                        yield return GetMailOutInfo(requestInfo, receiver, debtor);
                }
            }
        }

        /// <summary>
        /// Same split as the overload above, but each request comes paired with its generated file
        /// and signature path, and both are attached to each mail made for that request.
        /// </summary>
        private IEnumerable<MailOutInfo> GetMailOutInfo(IEnumerable<(RequestInfo req, string file, string sign)> requests)
        {
            // Loaded once per enumeration and shared by all mails.
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            foreach (var requestInfo in requests)
            {
                if (requestInfo.req.Type.GetRequestTypeEnum() == RequestTypeEnum.Debtor)
                {
                    var orgInfo = new OrganizationInfo
                    {
                        Title = debtor.FullNames.Nominative,
                        ShortTitle = debtor.ShortNames.Nominative,
                        INN = debtor.INN,
                        IsPerson = true,
                        Address = debtor.JuridicalAddress.полныйАдрес,
                    };
                    var mail = GetMailOutInfo(requestInfo.req, new ReceiverInfo { OrgInfo = orgInfo }, debtor);
                    // The attachment order is the document first and its signature second.
                    mail.AttachedFiles = new [] {requestInfo.file, requestInfo.sign};
                    yield return mail;
                }
                else
                {
                    foreach (var receiver in requestInfo.req.Receivers)
                    {
                        var mail = GetMailOutInfo(requestInfo.req, receiver, debtor);
                        // Every receiver of one request gets a fresh array with the same document
                        // and signature paths.
                        mail.AttachedFiles = new[] { requestInfo.file, requestInfo.sign };
                        yield return mail;
                    }
                }
            }
        }

        /// <summary>
        /// Builds one mail for one receiver: copies request identity fields, picks a measure type
        /// from the people the request covers, builds the report text, copies the receiver details
        /// and sets the send and response dates.
        /// </summary>
        private MailOutInfo GetMailOutInfo(RequestInfo requestInfo, ReceiverInfo receiver, DebtorInfo debtor)
        {
            var mail = new MailOutInfo();
            var requestType = requestInfo.Type.GetRequestTypeEnum();
            mail.RequestType = requestType;
            // Describes which people the request is about; its flags drive the measure type chosen
            // below.
            var requestObj  = requestInfo.GetAboutWhoRequest();
            // The name is built with a null argument here, so no alternative naming input is
            // given.
            mail.DocumentName = requestInfo.GetMailOutName(null);
            mail.MailNumber = requestInfo.MailOutNumber;
            mail.PacketRequestPersons = requestInfo.PersonList;

            // Stays None when no branch matches, for example a request about the debtor alone with
            // no spouse or child.
            MeasureReportType measureType = MeasureReportType.None;
            if (requestObj.HasChild)
            {
                // With children, the type depends on whether the debtor is included and which
                // spouses are present. With the debtor included and no current spouse, the result
                // is DebtorAndFormerAndChild even if there is no ex-spouse.
                if (requestObj.HasDebtor)
                    if (requestObj.HasCurrentSpouse && requestObj.HasExSpouse)
                        measureType = MeasureReportType.Union;
                    else if (!requestObj.HasCurrentSpouse)
                        measureType = MeasureReportType.DebtorAndFormerAndChild;
                    else
                        measureType = MeasureReportType.DebtorAndSpouseAndChild;
                else 
                    if (!requestObj.HasCurrentSpouse && !requestObj.HasExSpouse)
                        measureType = MeasureReportType.Child;
                    else
                        if (!requestObj.HasCurrentSpouse)
                            measureType = MeasureReportType.FormerAndChild;
                        else
                            measureType = MeasureReportType.SpouseAndChild;
            }
            else
            {
                // Checked in order, so the first match wins: debtor with both spouses, then debtor
                // with an ex-spouse, then debtor with a current spouse; without the debtor an
                // ex-spouse takes precedence over a current spouse, giving Former.
                if (requestObj.HasDebtor && requestObj.HasCurrentSpouse && requestObj.HasExSpouse)
                    measureType = MeasureReportType.DebtorAndSpouseAndFormer;
                else if (requestObj.HasDebtor && requestObj.HasExSpouse)
                    measureType = MeasureReportType.DebtorAndFormer;
                else if (requestObj.HasDebtor && requestObj.HasCurrentSpouse)
                    measureType = MeasureReportType.DebtorAndSpouse;
                else if (!requestObj.HasDebtor && requestObj.HasExSpouse)
                    measureType = MeasureReportType.Former;
                else if (!requestObj.HasDebtor && requestObj.HasCurrentSpouse)
                    measureType = MeasureReportType.Spouse;
            }
            // Example: HasChild true, HasDebtor true, HasCurrentSpouse true, HasExSpouse false
            // selects DebtorAndSpouseAndChild, which takes the bridge text path below.
            mail.MeasureReportType = measureType;
            // These types, and Former when there is only one ex-spouse, take their text straight
            // from the bridge with the debtor's sex; every other type first tries a builder
            // specific to the request type.
            if (measureType == MeasureReportType.SpouseAndChild ||
                measureType == MeasureReportType.DebtorAndChild ||
                measureType == MeasureReportType.DebtorAndSpouseAndChild ||
                (measureType == MeasureReportType.Former && !requestObj.HasMoreThenOneExSpouse))
                mail.ReportString = _bridge.GetMeasureText(
                    mail.RequestType,
                    receiver.OrgInfo.Title,
                    mail.DocumentName,
                    measureType,
                    debtor.Sex, false);
            else
            {
                // The factory may return null for a request type; then the bridge text is used
                // with the same arguments as the first branch.
                var measureBuilder = MeasureBuilderFactory.BuildPacketRequestMeasureBuilder(mail.RequestType);
                if (measureBuilder != null)
                mail.ReportString = measureBuilder.GetMeasureText(
                    receiver.OrgInfo.Title,
                    requestObj,
                    requestObj.FirstSpouse?.Sex ?? false
                    );
                else
                    mail.ReportString = _bridge.GetMeasureText(mail.RequestType,
                        receiver.OrgInfo.Title, 
                        mail.DocumentName,
                        measureType,
                        debtor.Sex, false);
            }
            
            mail.RecipientName = receiver.OrgInfo.Title;
            mail.RecipientINN = receiver.OrgInfo.INN;
            mail.RecipientAddress = receiver.OrgInfo.Address;
            // Whether the mail appears in the report depends only on the request type.
            mail.IncludeReport = requestInfo.Type.IsNeedShowInReport();
            // Send date comes from the bridge clock rather than the system clock, so all dates
            // here follow the bridge's notion of now.
            mail.SendDate = _bridge.DateTimeNow;
            // The settings are keyed by the numeric value of the request type.
            var repRecType = (short) mail.RequestType;

            // With no setting or CalendarDays of zero or less, ResponseWaitingDate keeps its
            // default; for example CalendarDays 30 sets it 30 days after SendDate.
            var setting = _settingsDAO.GetByRequestType(repRecType);
            if (setting != null && setting.CalendarDays > 0)
            {
                mail.ResponseWaitingDate = 
                mail.SendDate.AddDays(setting.CalendarDays);
            }

            return mail;
        }

        public void CreateRegulationContact(OrganizationInfo orgInfo, string requestType, bool sendAllowed = true)
        {
            // Loads the current debtor and manager by the bridge identifiers so the bridge gets
            // complete objects, not identifiers.
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            var manager = _managerDAO.GetManagerById(_bridge.ManagerId);
            _bridge.CreateRegulationContact(orgInfo, requestType, debtor, manager, sendAllowed);
        }

        /// <summary>
        ///     Получить путь к файлу word'ного заявления
        /// </summary>
        /// <returns>Полный путь вида piUser.StorageFolder\&lt;фамилия_то_чка_имя&gt;\&lt;day.month.year__hr.mi.sek&gt;\</returns>
        public override string GetDefaultPath()
        {
            // The folder name comes from the debtor record, so the path differs per debtor.
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            return _bridge.GetDefaultPath(debtor.GetRequestFolderName());
        }

        /// <summary>
        ///     Сформировать КО для должника
        /// </summary>
        /// <param name="personData">ФИО и дата рождения должника через запятую</param>
        /// <returns></returns>
        public string GetKO(string personData)
        {
            return _bridge.GetKO(personData);
        }

        /// <summary>
        /// Получить информацию для едиого бланка заявления
        /// </summary>
        /// <returns>Информацию о должнике, его супруге, его детях, менеджере, его процедуре, настройки запроса и отправления</returns>
        public UnionPacketRequestInfo GetPacketRequestInfo()
        {
            // Uses the identifiers currently held by the bridge; the internal overload accepts
            // explicit ones.
            return GetPacketRequestInfo(_bridge.ManagerId, _bridge.DebtorId, _bridge.ManProcId);
        }
        
        /// <summary>
        ///     Открывает инструкцию по регламентированному взаимодействию
        /// </summary>
        public void OpenRegulationContactInstruction()
        {
            _bridge.OpenRegulationContactInstruction();
        }

        /// <summary>
        ///     Открывает инструкцию по созданию запроса в котором недоступна электронная подача
        /// </summary>
        public void OpenPhysicalPacketRequestInstruction()
        {
            _bridge.OpenPhysicalPacketRequestInstruction();
        }

        /// <summary>
        ///     Печать конвертов
        /// </summary>
        /// <param name="orgInfoArray">Масив информации о получателе заявок</param>
        /// <param name="typeAddress">1 - почтовый, 2 - юридический</param>
        public override void PrintEnvelopes(OrganizationInfo[] orgInfoArray, int typeAddress = -1)
        {
            // The debtor is loaded here and passed with the receivers; how typeAddress is applied,
            // including its default of -1, is left to the bridge.
            var debtor = _debtorDAO.GetDebtorById(_bridge.DebtorId);
            _bridge.PrintEnvelopes(debtor, orgInfoArray, typeAddress);
        }

        /// <summary>
        ///     Валидация данных перед сохранением заявления в zip-архиве
        /// </summary>
        /// <param name="debtor">Информация о должнике</param>
        /// <param name="requestsInfoArray">Информация о запросах</param>
        /// <returns></returns>
        public bool ValidateDataForZip(DebtorInfo debtor, RequestInfo[] requestsInfoArray)
        {
            // The manager's correspondence address may be absent, in which case null is passed as
            // the address.
            var manager = _managerDAO.GetManagerById(_bridge.ManagerId);
            // Lazy pairs of each request's zip document file name and the request itself; nothing
            // is computed until the bridge enumerates them.
            var fileNameToRequestInfo =
                requestsInfoArray.Select(r => new KeyValuePair<string, RequestInfo>(debtor.GetDocFileNameForZip(r), r));
            return _bridge.ValidateDataForMIRENORZip(manager.CorrespondAddress?.полныйАдрес, fileNameToRequestInfo);
        }

        /// <summary>
        ///     Отправка статистики
        /// </summary>
        /// <param name="markName">Метка об отправляемом событии</param>
        public override void SendStatistic(string markName)
        {
            // Each known mark sends one fixed statistic section; an unknown mark is only logged
            // and sends nothing.
            switch (markName)
            {
                case PRINT_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.PacketRequestPrint);
                    break;
                case SAVE_AS_DOC_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.PacketRequestEdit);
                    break;
                case SAVE_AS_PDF_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.DebtorPacketRequestSavePDF);
                    break;
                case PERSON_LIST_FOCUSED_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.dmsNameOfPacketRequestReceiversIsFilledInLookup);
                    break;
                case SELECT_CHILDREN_MARK:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.dmFamilyOfDebtorHaveChildList);
                    break;
                case SAVE_AS_ZIP:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.UnionPacketRequestSaveAsZip);
                    break;
                case TWO_REQUEST_ADDRESS:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.RegistrationAndFactAddressCheckedPacketRequest);
                    break;
                case TWO_REQUEST_ADDRESS_AND_ADD_TO_TEXT:
                    _bridge.SendStatisticToDatamart(
                        DMStatisticSections.RegistrationAndFactAddressAndAddToTextCheckedPacketRequest);
                    break;
                case CLICK_SEND_RPSS:
                    _bridge.SendStatisticToDatamart(DMStatisticSections.ClickSendPacketRequestByRPSS);
                    break;
                default:
                    _log.Error("Метка \"" + markName + "\" отсутствует");
                    break;
            }
        }

        #endregion

        /// <summary>
        /// Gathers debtor, spouses, children, manager, procedure, settings and last mail data, then
        /// fills full addresses, overrides the manager email, declines the SRO names, sets the mail
        /// mask and formats today's date; the manager, procedure, Sro and mail info objects are
        /// dereferenced, so none of them may be null.
        /// </summary>
        internal UnionPacketRequestInfo GetPacketRequestInfo(Guid managerId, Guid debtorId, Guid manProcId)
        {
            var packetInfo = new UnionPacketRequestInfo
            {
                Debtor = _debtorDAO.GetDebtorById(debtorId),
                Spouses = _spouseDAO.GetDebtorSpouses(debtorId).ToArray(),
                Children = _childPersonDAO.GetDebtorChildren(debtorId).ToArray(),
                ManagerProcedure = _managerProcedureDAO.GetManagerProcedureById(manProcId),
                Manager = _managerDAO.GetManagerById(managerId),
                Settings = _bridge.GetSettings(),
                MailOutInfo = _bridge.GetLastMailOutInfo(),
                IsEmptyHeader = _bridge.GetIsEmptyHeader(managerId),
            };
            // Fills the address objects inside packetInfo; the returned value is the same object
            // and is not needed.
            FillAdresses(packetInfo);

            #region Контактные данные служащего, если отсутствуют, берутся данные из процедуры.

            // A non-blank email stored on the procedure replaces the manager's own email; a blank
            // or whitespace one leaves it as is.
            if (!string.IsNullOrWhiteSpace(packetInfo.ManagerProcedure.ManagerEmail))
                packetInfo.Manager.Email = packetInfo.ManagerProcedure.ManagerEmail;

            #endregion
            #region Преобразование склонений в соответствующий падеж

            // Both name forms are rebuilt from their nominative value, so any other cases already
            // stored are replaced by the bridge's declension.
            packetInfo.Manager.Sro.FullNames = _bridge.GetSroDeclension(packetInfo.Manager.Sro.FullNames.Nominative);
            packetInfo.Manager.Sro.ShortNames = _bridge.GetSroDeclension(packetInfo.Manager.Sro.ShortNames.Nominative);

            #endregion

            #region Добавляем значение маски для выходных документов

            // The mail mask is read per procedure and written onto the mail info loaded from the
            // bridge.
            packetInfo.MailOutInfo.MailOutMask = _managerProcedureDAO.GetMailOutMask(manProcId);

            #endregion

            #region Формат отображения даты

            // Short date format follows the current culture of the running thread.
            packetInfo.NowDate = _bridge.DateTimeNow.ToShortDateString();
            #endregion
            return packetInfo;
        }

        /// <summary>
        /// Заполняет полные адреса для организаций
        /// </summary>
        /// <param name="info">данные для единого бланка заявления</param>
        /// <returns></returns>
        private UnionPacketRequestInfo FillAdresses(UnionPacketRequestInfo info)
        {
            #region Добавляем полные адреса

            // Only the debtor's two addresses, the manager's two addresses and each child's
            // address are filled; spouse addresses are not touched here.
            _bridge.FillFullAddress(info.Debtor.JuridicalAddress);
            _bridge.FillFullAddress(info.Debtor.PostAddress);
            _bridge.FillFullAddress(info.Manager.JuridicalAddress);
            _bridge.FillFullAddress(info.Manager.HomeAddress);

            // With no children the loop does nothing; Children must still be a non-null array.
            foreach (var t in info.Children)
                _bridge.FillFullAddress(t.Address);

            #endregion

            return info;
        }

        /// <summary>Обновить данные о должнике, если он был выбран из справочника</summary>
        /// <param name="debtor">Данные для обновления</param>
        public void UpdateDebtor(DebtorInfo debtor)
        {
            // Writes over the record of the debtor currently held by the bridge, whatever
            // identifier the passed object carries.
            _debtorDAO.UpdateDebtor(_bridge.DebtorId, debtor);
        }

        /// <summary> Получение информации о подразделениях с сайта update.fssprus.ru по номеру или коду подразделения</summary>
        /// <param name="query">Введенный номер или код подразделения</param>
        /// <param name="code">Если не указано, используется поиск по задаваемому коду подразделения, иначе - по указанному коду подразделения</param>
        /// <returns></returns>
        public IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null)
        {
            return _bridge.GetSubdivisionByQuery(query, code);
        }

        public string FindContactFromDatabase(string query, bool isPerson=false)
        {
            return _bridge.FindContactFromDatabase(query, isPerson);
        }

        /// <summary>
        /// Instance cache, so cached results live as long as this controller and are not shared
        /// with other instances.
        /// </summary>
        private readonly System.Runtime.Caching.MemoryCache _mimelioCache =
            new System.Runtime.Caching.MemoryCache(MIMELIO_CACHE_NAME);

        /// <summary> Поиск контактов из mimelio после ввода строки поиска </summary>
        /// <param name="query">Строка поиска</param>
        /// <returns>Строка с JSON-кодом подходящих контаков, либо null если их нет</returns>
        public string FindContactFromMimelio(string query)
        {
            // Upper-casing makes queries differing only in letter case share one entry; query must
            // not be null or ToUpper throws.
            var key = query.ToUpper();
            if (_mimelioCache.Contains(key))
                return _mimelioCache[key].ToString();
            // The original query, not the upper-cased key, is sent to the bridge.
            var result = _bridge.FindContactFromMimelio(query);
            // A null result is not cached, so a search with no matches is sent to the bridge again
            // next time.
            if (result != null)
                _mimelioCache.Add(key, result,
                    new System.Runtime.Caching.CacheItemPolicy
                    {
                        SlidingExpiration = MIMELIO_LIFE_TIME
                    });
            return result;
        }

        /// <summary> Редактирование информации о супруге перед созданием заявления </summary>
        /// <param name="spouseId">Идншифкатор супруга</param>
        /// <returns>Информацию о супруге </returns>
        public SpouseInfo EditSpouse(string spouseId)
        {
            // Returns null without calling the bridge when the spouse is not found for the current
            // debtor.
            var spi = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
            if (spi == null) return null;
            // The bridge returns the edited spouse, which replaces the loaded one before saving.
            spi = _bridge.EditSpouse(spi);
            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, spi);
            // Re-read through the SpouseInfo DAO so the caller gets the saved data in the view
            // form rather than the stored form.
            return _spouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
        }

        /// <summary>
        /// Обновить адрес супруга
        /// </summary>
        /// <param name="spouseId"></param>
        /// <param name="addressModel"></param>
        public void UpdateSpouseAddress(string spouseId, AddressModel addressModel)
        {
            // Each update method below loads the stored spouse, changes some fields and saves it;
            // an unknown spouse id makes it return without saving.
            var dbSpouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
            if (dbSpouse == null)
                return;
            dbSpouse.Address.PostIndex = addressModel.индекс;
            dbSpouse.Address.Region = addressModel.субъект.text;
            // The region code is changed only when the region id parses as an integer; otherwise
            // the previously stored code stays.
            if (int.TryParse(addressModel.субъект.id, out var regionCode))
                dbSpouse.Address.RegionCode = regionCode;
            dbSpouse.Address.City = addressModel.город.text;
            dbSpouse.Address.AAddress = addressModel.улица.text;
            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, dbSpouse);
        }

        /// <summary>
        /// Обновить паспортные данные супруга
        /// </summary>
        /// <param name="spouseId"></param>
        /// <param name="passportModel"></param>
        public void UpdateSpousePassport(string spouseId, PassportInfo passportModel)
        {
            var dbSpouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
            if (dbSpouse == null)
                return;
            dbSpouse.Passport.Series = passportModel.Serial;
            dbSpouse.Passport.Number = passportModel.Number;
            dbSpouse.Passport.Code = passportModel.GivenCode;
            dbSpouse.Passport.Given = passportModel.GivenBy;
            // A missing issue date is stored as an empty string; a present one is stored in the
            // current culture's short date format.
            dbSpouse.Passport.Date = passportModel.GivenDate.HasValue ? passportModel.GivenDate.Value.ToShortDateString() : string.Empty;
            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, dbSpouse);
        }

        /// <summary>
        /// Обновить информацию о смерти супруга
        /// </summary>
        /// <param name="spouseId"></param>
        /// <param name="spouseInfo"></param>
        public void UpdateSpouseDeathInfo(string spouseId, SpouseInfo spouseInfo)
        {
            var dbSpouse = _debtorSpouseDAO.GetDebtorSpouseById(_bridge.DebtorId, spouseId);
            if (dbSpouse == null)
                return;
            // Only the divorce certificate date is copied; a certificate object is created first
            // if the stored spouse has none.
            if (spouseInfo.DivorceCertificate != null)
            {
                if (dbSpouse.DivorceCert == null)
                {
                    dbSpouse.DivorceCert = new CertificateInfo(CertificateType.Divorce);
                }
                dbSpouse.DivorceCert.Date = spouseInfo.DivorceCertificate.Date;
            }
            // Always replaced, so a null DeathInfo clears the stored death data.
            dbSpouse.DeathDataEntry = spouseInfo.DeathInfo;
            _debtorSpouseDAO.UpdateSpouse(_bridge.DebtorId, dbSpouse);
        }

        public string GetKOByType(string personData, string type)
        {
            return _bridge.GetKOByType(personData, type);
        }

        public OrganizationInfo GetSimilarOrgFromLookup(string type)
        {
            return _bridge.GetSimilarOrgFromLookup(type);
        }

        public override string GetRequestTemplate(RequestInfo requestInfo, string procType = "")
        {
            // An empty procType is taken from the current procedure's nominative type name in
            // lower case; if any part of that chain is null it stays null and the folder becomes
            // None.
            if (string.IsNullOrEmpty(procType))
            {
                var managerProcedure = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);
                procType = managerProcedure?.ProcedureTypeDeclension?.Nominative?.ToLower();
            }
            // The template is chosen by person type of the request, procedure folder and
            // organisation type, with None used for a missing request type.
            var condition = new RegulationOrgCondition
            {
                PersonTypeFolder = requestInfo.GetPersonTypeByRequest(),
                ProcedureTypeFolder = procType != null ? 
                    procType.GetProcTypeFolder() : ProcedureTypeFolder.None,
                RegulationOrgType = requestInfo.Type?.GetRegulationOrgType() ?? RegulationOrgType.None,
            };
            return _documentProvider.GetBody(condition);
        }

        /// <summary>
        /// Same lookup as GetRequestTemplate, but the person type comes from a person and the
        /// request type from a string, and it only asks whether a body exists.
        /// </summary>
        public override bool TemplateExists(PersonInfo person, string requestType, string procType = "")
        {
            if (string.IsNullOrEmpty(procType))
            {
                var managerProcedure = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);
                procType = managerProcedure?.ProcedureTypeDeclension?.Nominative?.ToLower();
            }
            var condition = new RegulationOrgCondition
            {
                PersonTypeFolder = person.GetPersonTypeByPerson(),
                ProcedureTypeFolder = procType != null ? 
                        procType.GetProcTypeFolder() : ProcedureTypeFolder.None,
                    RegulationOrgType = requestType?.GetRegulationOrgType() ?? RegulationOrgType.None
            };
            return _documentProvider.IsAvailable(condition);
        }

        /// <summary>
        /// Merges the enabled attachments into copies of the generated PDFs in
        /// attachmentsTempFolder and returns a map from each original PDF path to its temp copy,
        /// keeping only copies that exist.
        /// </summary>
        protected override Dictionary<string, string> GetTempPDFWithAttachmentsPathList(
            DebtorInfo debtor, 
            RequestInfo[] requestsInfoArray,
            SaveToPathInfo saveToPathInfo, 
            PacketRequestSettings settings,
            IEnumerable<string> packetRequestPdfFiles, 
            string attachmentsTempFolder,
            Action<string> generationLogCallback = null)
        {
            // Attachments are merged only for separate PDF files; saving as one file or in another
            // format skips every attachment step below.
            bool needAttachment = saveToPathInfo.SaveAsOne == false && saveToPathInfo.Extension.ToUpper() == "PDF";
            List<string> results = new List<string>();
            // Target paths keep the original file name inside the temp folder; these files are
            // expected to already exist there when merging.
            foreach (string pdfFile in packetRequestPdfFiles)
            {
                var fileName = Path.GetFileName(pdfFile);
                var tempPdfFile = Path.Combine(attachmentsTempFolder, fileName);
                results.Add(tempPdfFile);
            }

            // The court act is merged unscaled; when no court act path is found the base class
            // handler is called instead.
            if (settings.IsAttachCourtAct & needAttachment)
            {
                AttachDocumentToPdfs(results, GetCourtActPath, "судебного акта", false, HandleCourtActNotExist, generationLogCallback);
            }

            if (settings.IsAttachMarrigeDivorceCertificate & needAttachment)
            {
                // Marriage certificate scans are taken from spouses whose marriage certificate has
                // a date and file name, except those with a dated divorce certificate whose
                // marriage did not end by death.
                Func<SpouseInfo, bool> getAllSpouses =
                    (s) => !(s.DivorceCertificate != null &&
                             s.DivorceCertificate.Date.HasValue &&
                             !IsMarriageEndedByDeath(s)) &&
                           s.MarriageCertificate != null &&
                           s.MarriageCertificate.Date.HasValue &&
                           !string.IsNullOrEmpty(s.MarriageCertificate.DocFileName);
                // An empty name makes the combined path point at the spouse folder itself, which
                // is not a file, so that spouse gets no attachment.
                Func<SpouseInfo, string> getFileNameFunc = (s) =>
                {
                    if (s.MarriageCertificate != null &&
                        !string.IsNullOrEmpty(s.MarriageCertificate.DocFileName))
                        return s.MarriageCertificate.DocFileName;
                    return string.Empty;
                };

                AttachSpouseDocumentsListToPdf(results, requestsInfoArray, getAllSpouses, getFileNameFunc,
                    "свидетельства о заключении брака", generationLogCallback, false);

                // Sends the statistic at most once, and only when a scan file actually exists for
                // a spouse of the first request that has spouses.
                SendSpouseDocumentStatisticsToDatamart(getFileNameFunc, requestsInfoArray,
                    DMStatisticSections.PacketRequestWithMarriageDivorceCertScan);
            }

            // Runs on the same setting as the marriage block, so with it enabled both marriage and
            // divorce scans are added, each to its own spouses.
            if (settings.IsAttachMarrigeDivorceCertificate & needAttachment)
            {
                // Divorce scans are taken only when the divorce certificate is dated and has a
                // file name and the marriage did not end by death.
                Func<SpouseInfo, bool> getAllSpouses =
                    (s) => s.DivorceCertificate != null &&
                           s.DivorceCertificate.Date.HasValue &&
                           !string.IsNullOrEmpty(s.DivorceCertificate.DocFileName) &&
                           !IsMarriageEndedByDeath(s);
                Func<SpouseInfo, string> getFileNameFunc = (s) =>
                {
                    if (s.DivorceCertificate != null &&
                        !string.IsNullOrEmpty(s.DivorceCertificate.DocFileName))
                        return s.DivorceCertificate.DocFileName;
                    return string.Empty;
                };

                AttachSpouseDocumentsListToPdf(results, requestsInfoArray, getAllSpouses, getFileNameFunc,
                    "свидетельства о расторжении брака", generationLogCallback, false);

                SendSpouseDocumentStatisticsToDatamart(getFileNameFunc, requestsInfoArray,
                    DMStatisticSections.PacketRequestWithMarriageDivorceCertScan);
            }

            if (settings.IsAttachDeathInfo & needAttachment)
            {
                // Death certificate scans need a death date and a stored file path.
                Func<SpouseInfo, bool> getBySpouseDeathStatus =
                    (s) => s.DeathInfo != null && s.DeathInfo.DeathDate.HasValue && !string.IsNullOrEmpty(s.DeathInfo.DocFilePath);
                Func<SpouseInfo, string> getFileNameFunc = (s) =>
                {
                    // DocFilePath is combined with the spouse folder like the other scan names, so
                    // it is used as a name relative to that folder.
                    if (s.DeathInfo != null && !string.IsNullOrEmpty(s.DeathInfo.DocFilePath))
                        return s.DeathInfo.DocFilePath;
                    return string.Empty;
                };
                AttachSpouseDocumentsListToPdf(results, requestsInfoArray, getBySpouseDeathStatus, getFileNameFunc,
                    "свидетельства о смерти супруга", generationLogCallback, false);

                SendSpouseDocumentStatisticsToDatamart(getFileNameFunc, requestsInfoArray,
                    DMStatisticSections.PacketRequestWithDeathSpouseCertScan);
            }
            // With no temp folder the result is empty and the callers get no temp copies.
            if(!Directory.Exists(attachmentsTempFolder)) return new Dictionary<string, string>();
            var dictionaryResult = new Dictionary<string, string>();
            // The map is keyed by the original path; two inputs with the same file name would map
            // to the same temp file, and Add throws on duplicate keys.
            foreach (var pdfFile in packetRequestPdfFiles)
            {
                var fileName = Path.GetFileName(pdfFile);
                var tempPdfFile = Path.Combine(attachmentsTempFolder, fileName);
                if (File.Exists(tempPdfFile))
                    dictionaryResult.Add(pdfFile, tempPdfFile);
            }
            return dictionaryResult;
        }

        /// <summary>
        /// Merges one attachment into every listed PDF; each file is logged before its merge and
        /// all failed file names are shown together in one error.
        /// </summary>
        protected override void AttachDocumentToPdfs(IEnumerable<string> results,
            Func<string> getAttachmentPathFunc,
            string attachmentDescription,
            bool scaleDownAttach,
            Action notExistAction = null,
            Action<string> generationLogCallback = null)
        {
            // The path is fetched once and reused for every PDF.
            string attachmentPath = getAttachmentPathFunc.Invoke();
            // A null or empty path means no attachment; only the optional handler runs and no file
            // is changed.
            if (string.IsNullOrEmpty(attachmentPath))
            {
                notExistAction?.Invoke();
                return;
            }
            List<string> failedMergeFiles = new List<string>();
            foreach (string pdfFile in results)
            {
                generationLogCallback?.Invoke(
                    string.Format("Добавление приложенного {0}{1}для {2}...", attachmentDescription, Environment.NewLine,
                        Path.GetFileName(pdfFile)));
                // A failed merge does not stop the loop; remaining files are still processed.
                var mergeSuccess = MergePdfWithDocScan(pdfFile, attachmentPath, scaleDownAttach);
                if (!mergeSuccess)
                {
                    failedMergeFiles.Add(" - " + Path.GetFileName(pdfFile));
                }
            }

            if (failedMergeFiles.Any())
            {
                ShowAttachmentError(attachmentDescription, failedMergeFiles);
            }
        }

        /// <summary>
        /// For each PDF, finds its request by file name prefix, takes the request's spouses that
        /// pass the filter and merges each one's scan into that PDF.
        /// </summary>
        private void AttachSpouseDocumentsListToPdf(IEnumerable<string> pdfFilePathList, RequestInfo[] requestsInfoArray,
            Func<SpouseInfo, bool> spouseFilterFunc, Func<SpouseInfo, string> getSpouseFileNameFunc,
            string attachmentDescription, Action<string> generationLogCallback, bool scaleDownAttach)
        {
            List<string> mergeErrorFiles = new List<string>();
            foreach (string pdfFilePath in pdfFilePathList)
            {
                var file = Path.GetFileName(pdfFilePath);
                RequestInfo requestInfo = null;
                // The first request whose prefix matches wins, so a shorter prefix that is also
                // the start of another request's prefix can claim that request's files.
                foreach (var r in requestsInfoArray)
                {
                    string beginFileName = r.GetPredicateForSingle();
                    if (file.StartsWith(beginFileName))
                    {
                        requestInfo = r;
                        break;
                    }
                }
                // PDFs with no matching request or no person list get no spouse attachments.
                if (requestInfo == null || requestInfo.PersonList == null)
                    continue;
                var spouseCollection =
                    requestInfo.PersonList.Where(p => p is SpouseInfo).Select(p => p as SpouseInfo);
                spouseCollection = spouseCollection.Where(spouseFilterFunc);
                foreach (var spouse in spouseCollection)
                {
                    var spouseId = Guid.Empty;
                    // Spouses whose PersonId is not a GUID are skipped because their folder cannot
                    // be found.
                    if (!Guid.TryParse(spouse.PersonId, out spouseId))
                        continue;
                    AttachSpouseDocumentToPdf(pdfFilePath, spouseId, getSpouseFileNameFunc.Invoke(spouse),
                        mergeErrorFiles, generationLogCallback, scaleDownAttach);
                }
            }
            // Several spouses can fail on the same PDF, so duplicate names are dropped before the
            // single error message.
            mergeErrorFiles = mergeErrorFiles.Distinct().ToList();
            if (mergeErrorFiles.Count > 0)
                ShowAttachmentError(attachmentDescription, mergeErrorFiles);
        }

        /// <summary>
        /// Merges one spouse scan into one PDF when the scan exists in the spouse folder; a missing
        /// scan is skipped silently, and a failed merge adds the PDF name to the shared error list.
        /// </summary>
        private void AttachSpouseDocumentToPdf(string pdfFilePath, Guid spouseId, string spouseScanFileName,
            List<string> mergeErrorFiles, Action<string> generationLogCallback = null, bool scaleDownAttach = true)
        {
            var spouseFolder = _bridge.GetSpouseFolder(spouseId);
            var fullFileNameWithPath = Path.Combine(spouseFolder, spouseScanFileName);
            var pdfFileName = Path.GetFileName(pdfFilePath);
            if (File.Exists(fullFileNameWithPath))
            {
                generationLogCallback?.Invoke(
                    $"Добавление приложенного файла документов супруга{Environment.NewLine}для {pdfFileName}...");
                var mergeSuccess = MergePdfWithDocScan(pdfFilePath, fullFileNameWithPath, scaleDownAttach);
                if (!mergeSuccess)
                    mergeErrorFiles.Add(" - " + pdfFileName);
            }
        }

        private void SendSpouseDocumentStatisticsToDatamart(Func<SpouseInfo, string> getFileName,
            RequestInfo[] requestsInfoArray, DMStatisticSections sectionId)
        {
            // Looks only at the first request that has at least one spouse; later requests are not
            // checked.
            if (requestsInfoArray == null) return;
            var request = requestsInfoArray.FirstOrDefault(r =>
                r.PersonList?.FirstOrDefault(p => p is SpouseInfo) != null);
            if (request == null || request.PersonList == null)
                return;
            var spouseCollection = request.PersonList.Where(p => p is SpouseInfo).Select(p => p as SpouseInfo);
            // Stops at the first spouse with an existing scan, so one statistic is sent per call
            // at most.
            foreach (var spouse in spouseCollection)
            {
                if (string.IsNullOrEmpty(spouse.PersonId))
                    continue;
                Guid spouseId = Guid.Empty;
                if (Guid.TryParse(spouse.PersonId, out spouseId))
                {
                    var spouseFolder = _bridge.GetSpouseFolder(spouseId);
                    var fullFileNameWithPath = Path.Combine(spouseFolder, getFileName.Invoke(spouse));
                    if (File.Exists(fullFileNameWithPath))
                    {
                        _bridge.SendStatisticToDatamart(sectionId);
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Returns true only when at least one mail was created on the RPSS service and recorded;
        /// cancel, empty generation or no remote ids return false, and other failures are rethrown
        /// wrapped.
        /// </summary>
        public bool CreateRpssMails(DebtorInfo debtor, RequestInfo[] requests, PacketRequestSettings settings, string headerForWord, string styles, Action<string> logCallback)
        {
            // The same folder is used to save, to list files for the signing form and as the base
            // for the signature files.
            var pathToSave = GetDefaultPath();
            logCallback("Начинаем генерировать документы...");
            var results = CreateDocsForRpss(debtor, requests, settings, headerForWord, styles, logCallback, pathToSave);

            // Nothing generated means nothing to sign, so it returns before opening the signing
            // form.
            if (results == null || !results.Any())
            {
                logCallback("Документы не сгенерированы...");
                return false;
            }

            logCallback("Открываем форму \"Подписание электронной подписью\"");
            // Only file names are shown to the signing form with the folder passed apart; an empty
            // certificate number means the user cancelled, and the generated files are deleted.
            var certificateNumber = _bridge.GetCertificateNumber(results.Select(f => Path.GetFileName(f)), pathToSave);
            if (string.IsNullOrEmpty(certificateNumber))
            {
                logCallback("Отправка отменена. Регресс изменений...");
                SafeClearFiles(results);
                return false;
            }
            
            // Sent once the user has chosen a certificate, before signing begins, so it is
            // recorded even if signing or sending later fails.
            _bridge.SendStatisticToDatamart(DMStatisticSections.SendSignedPacketRequestByRPSS);
            try
            {
                logCallback("Подписываем документы...");
                _bridge.CreateDocsSign(results, certificateNumber, logCallback);

                logCallback("Готовим список исходящей корреспонденции...");
                // Pairs requests with files by position, so results must be in the same order as
                // requests; extra items on either side are dropped by Zip.
                var requestsCollection = 
                    requests.Zip(results, (r, d) => (req: r, file: d, sign: d + "." + SIGN_EXT));
                var mailOutInfo = GetMailOutInfo(requestsCollection).ToArray();
                logCallback("Cоздание отправлений на сервисе RPSS...");
                _bridge.CreateRpssMails(mailOutInfo, _managerDAO.GetManagerById(_bridge.ManagerId));

                // Mails without an RPSS id were not created remotely and are neither recorded nor
                // counted as success.
                var validMail = mailOutInfo.Where(m => !string.IsNullOrEmpty(m.RpssId)).ToArray();
                if (validMail.Any())
                {
                    logCallback("Создаём записи в разделе исходящей корреспонденции...");
                    _bridge.CreatePacketRequestMailOut(validMail);
                    logCallback("Успешно!");
                    return true;
                }
                // When no mail got an id, the generated files are deleted and false is returned.
                logCallback("Отправка завершилась неудачей! Регресс изменений...");
                SafeClearFiles(results);
                return false;
            }
            catch (Exception ex)
            {
                // Files are removed before rethrowing; the new exception names the certificate and
                // keeps the original as inner exception.
                SafeClearFiles(results);
                throw new Exception("Ошибка при попытке подписать и отправить. Сертификат " + certificateNumber,
                    ex);
            }

        }

        /// <summary>
        /// Generates one PDF per request in pathToSave and adds attachment files, returning the
        /// saved file paths.
        /// </summary>
        private IEnumerable<string> CreateDocsForRpss(DebtorInfo debtor, RequestInfo[] requests, PacketRequestSettings settings,
            string headerForWord, string styles, Action<string> logCallback, string pathToSave)
        {
            // Sets a static clock used for generated document names, so names follow the bridge's
            // time; this is shared by every user of that helper.
            DocumentNameHelper.DateTimeNow = _bridge.DateTimeNow;

            // Separate PDF files are always produced here, never a single combined file.
            var saveToPathInfo = new SaveToPathInfo
            {
                PathToSave = pathToSave,
                Extension = "pdf",
                SaveAsOne = false
            };
            logCallback("Формируем html файлы...");
            // The procedure must exist, since its short name is read without a null check.
            var procedure = _managerProcedureDAO.GetManagerProcedureById(_bridge.ManProcId);
            var shortProcedureName = procedure.GetShortProcedureName();
            var docFileNameToContent = 
                debtor.GetDocFileNameToContent(requests, saveToPathInfo, shortProcedureName, headerForWord, styles);
            var results = SaveDocuments(
                    docFileNameToContent, saveToPathInfo.PathToSave, saveToPathInfo.Extension,
                    saveToPathInfo.SaveAsOne, settings.IsAttachManagerSign, logCallback
                    );

            logCallback("Добавляем файлы приложений...");
            // The returned paths are those saved above; attachment processing is given the same
            // list.
            ProcessAttachmentsZIP(debtor, requests, saveToPathInfo, settings, results, logCallback);

            return results;
        }
    }
}
