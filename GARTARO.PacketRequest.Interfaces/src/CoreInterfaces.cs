using System;
using System.Collections.Generic;
using System.Windows.Forms;
using GARTARO.PacketRequest.Forms.Interfaces;
using Interop.Datamart;
using OBVEVO.Domain.Address;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.DebtorFamily.Spouse;
using OBVEVO.Domain.Mails;
using OBVEVO.Domain.PacketRequest;
using OBVEVO.Domain.PacketRequest.Settings;
using OBVEVO.Domain.PassportDocument;
using OBVEVO.Domain.SaveToPathDocument;
using OBVEVO.Domain.Search;

namespace GARTARO.PacketRequest.Core.Interfaces
{
    /// <summary>
    /// What the request controllers need from the program: the current procedure, dialogs, documents,
    /// outgoing mail and statistics. The program's PacketRequestBridge (132) and PacketRequestHost (140)
    /// implement it.
    /// </summary>
    public interface IPacketRequestBridge
    {
        Guid ManagerId { get; }
        Guid DebtorId { get; }
        Guid ManProcId { get; }
        Guid ProcedureId { get; }
        DateTime DateTimeNow { get; }
        void SetOwner(IWin32Window owner);
        void SaveSettings(PacketRequestSettings settings);
        PacketRequestSettings GetSettings();
        bool GetSupportIsActive();
        bool GetIsLite();
        void ConvertHtmlDocuments(Dictionary<string, string> documents, string format, Func<bool> isCanceled = null, Action<string> progress = null);
        void WriteUserLogAboutDocs(Dictionary<string, string> documents);
        void Alert_ErrorMessage(Exception exception);
        void Alert_Warning(string message);
        void CreateDocsSign(IEnumerable<string> files, string serialNumber, Action<string> progress = null);
        void CreateMIRENORArchive(IEnumerable<KeyValuePair<string, string>> documents, IEnumerable<RequestInfo> requests, string returnAddress, string archivePath, string archiveFileName);
        bool ValidateDataForMIRENORZip(string returnAddress, IEnumerable<KeyValuePair<string, RequestInfo>> requests);
        bool TryStartMIRENORUtil(string archivePath, Action<string> progress = null);
        string GetDebtorPassportPath();
        string GetManagerPassportPath();
        void PrintDocument(string documentPath);
        string CreateTempHtml(string html, bool withImages, string fileName);
        string OpenFolderDialog(string initialPath);
        string GetDefaultPath(string subFolder = null);
        void ShowAlert(string message);
        bool ShowCustomMessageBox(string message, string firstButtonText, string secondButtonText);
        bool ShowYesNo(string message);
        void OpenProcedureDocCopy(Guid? courtDocId = null, DateTime? courtDocDate = null);
        string GetProcedureCourtDocPath(Guid? courtDocId = null, DateTime? courtDocDate = null);
        void ShowAlertCourtDocNotExist(DateTime courtDocDate);
        void PrintEnvelopes(DebtorInfo debtor, OrganizationInfo[] organizations, int addressKindValue = -1);
        string GetKO(string contactType);
        SearchSettings GetSearchOptions();
        void CreateRegulationContact(OrganizationInfo organization, string contactType, DebtorInfo debtor, ManagerInfo manager, bool sendAllowed = true);
        AddressModel FillFullAddress(AddressModel address);
        Declension<string> GetSroDeclension(string sroName);
        /// <summary>The report sentence for a request (the program's request description builder).</summary>
        string GetMeasureText(RequestTypeEnum reportType, string requestName, string recipientName, MeasureReportType measureType, bool includeFirst, bool includeSecond);
        void CreatePacketRequestMailOut(MailOutInfo[] mailOutList);
        LastMailOutInfo GetLastMailOutInfo();
        void OpenRegulationContactInstruction();
        void OpenPhysicalPacketRequestInstruction();
        IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string subdivisionCode = null);
        string ShowDigitalSignatureDialog(string ownerInn);
        string FindContactFromDatabase(string inn, bool isPerson = false);
        string FindContactFromMimelio(string query);
        Spouse EditSpouse(Spouse spouse);
        string GetKOByType(string contactType, string regionName);
        OrganizationInfo GetSimilarOrgFromLookup(string organizationType);
        bool GetIsEmptyHeader(Guid documentId);
        PacketRequestKind OpenPacketRequestKindForm(PacketRequestKind kind = PacketRequestKind.KO);
        void SendStatisticToDatamart(DMStatisticSections dmSection);
        IEnumerable<BankOrganizationInfo> GetMainBanks();
        IPacketRequestExternal BuildNewPacketRequestExternal(PacketRequestKind kind);
        IEnumerable<BankOrganizationInfo> FindBankFromDb(string query);
        IEnumerable<BankOrganizationInfo> FindBankFromRbnk(string query);
        string GetHtmlTemplatesDefaultPath();
        DebtorInfo OpenDebtorProps(DebtorInfo debtor, string tabName);
        string GetSpouseFolder(Guid spouseId);
        ManagerInfo EditApiInfo(ManagerInfo manager);
        string GetCertificateNumber(IEnumerable<string> files, string selectedCertificate);
        void CreateRpssMails(MailOutInfo[] mailOuts, ManagerInfo manager);
        string GetInfoEmail();
        void ShowActivateSupportForm();
        void OpenSite(string url);
        bool IsEnableToEditDebtorInn();
    }

    /// <summary>The settings form's link to the program (140 MailOutSettingsBridge).</summary>
    public interface IRequestSettingsBridge
    {
        string GetMailOutResponseIntructionUrl();
    }

    /// <summary>The data a request page opens with.</summary>
    public interface IPacketRequestContentCollector<T>
    {
        T GetPacketRequestInfo();
    }

    /// <summary>The report sentence for a request that names persons.</summary>
    public interface IPacketRequestMeasureBuilder
    {
        string GetMeasureText(string resipientName, AboutWhoRequest aboutWhoRequest, bool isSpouseMale = false);
    }

    /// <summary>What a request page does, whatever the kind of recipients.</summary>
    public interface IPacketRequestController
    {
        bool GetSupportIsActive();
        bool GetIsLite();
        string OpenFolderDialog(string folderName);
        void OpenFolder(string folderName);
        void OpenProcedureDocCopy();
        SearchSettings GetSearchOptions();
        void ShowAlert(string message);
        bool ShowCustomMessageBox(string message, string button1, string button2);
        bool ShowYesNo(string message);
        string ShowDigitalSignatureDialog(string pathToSave);
        PacketRequestKind OpenPacketRequestKindForm(PacketRequestKind requestKind = PacketRequestKind.KO);
        void CreateMailOut(RequestInfo[] requestInfos);
        string GetDefaultPath();
        void PrintEnvelopes(OrganizationInfo[] orgInfoArray, int typeAddress = -1);
        void SendStatistic(string markName);
        string GetRequestTemplate(RequestInfo requestInfo, string procType = "");
        bool TemplateExists(PersonInfo person, string requestType, string procType = "");
        bool SaveDocumentAs(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null);
        bool SaveDocumentAsZip(DebtorInfo debtor, RequestInfo[] requestsInfoArray, SaveToPathInfo saveToPathInfo, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null);
        bool PrintDocument(DebtorInfo debtor, RequestInfo[] requestsInfoArray, PacketRequestSettings settings, string headerForWord, string styles, Action<string> generationLogCallback = null);
        void SaveSettings(PacketRequestSettings settings);
        IPacketRequestExternal BuildNewExternal(PacketRequestKind kind);
        DebtorInfo OpenDebtorProps(string tabName);
        ManagerInfo EditApiInfo();
        string GetInfoEmail();
        void ShowActivateSupportForm();
        void OpenSite(string url);
        bool IsEnableToEditDebtorInn();
    }

    /// <summary>Requests to authorities and other organisations (the union packet).</summary>
    public interface IUnionPacketRequestController : IPacketRequestController, IPacketRequestContentCollector<UnionPacketRequestInfo>
    {
        bool ValidateDataForZip(DebtorInfo debtor, RequestInfo[] requestsInfoArray);
        string GetKO(string personData);
        void CreateRegulationContact(OrganizationInfo orgInfo, string requestType, bool sendAllowed = true);
        void OpenRegulationContactInstruction();
        void OpenPhysicalPacketRequestInstruction();
        string FindContactFromDatabase(string query, bool isPerson = false);
        string FindContactFromMimelio(string query);
        SpouseInfo EditSpouse(string spouseId);
        void UpdateSpouseAddress(string spouseId, AddressModel addressModel);
        void UpdateSpousePassport(string spouseId, PassportInfo passportModel);
        void UpdateSpouseDeathInfo(string spouseId, SpouseInfo spouseInfo);
        string GetKOByType(string personData, string type);
        OrganizationInfo GetSimilarOrgFromLookup(string type);
        void UpdateDebtor(DebtorInfo debtor);
        IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null);
        bool CreateRpssMails(DebtorInfo debtor, RequestInfo[] requests, PacketRequestSettings settings, string headerForWord, string styles, Action<string> logCallback);
    }

    /// <summary>Requests to banks.</summary>
    public interface IBankPacketRequestController : IPacketRequestController, IPacketRequestContentCollector<BankPacketRequestInfo>
    {
        SpouseInfo EditSpouse(string spouseId);
        void UpdateSpouseAddress(string spouseId, AddressModel addressModel);
        void UpdateSpousePassport(string spouseId, PassportInfo passportModel);
        void UpdateSpouseDeathInfo(string spouseId, SpouseInfo spouseInfo);
        void UpdateDebtor(DebtorInfo debtor);
        IEnumerable<SubdivisionInfo> GetSubdivisionByQuery(string query, string code = null);
        IEnumerable<BankOrganizationInfo> FindBankFromDb(string query);
        IEnumerable<BankOrganizationInfo> FindBankFromRbnk(string query);
    }

    /// <summary>The reply periods of each kind of request (table PacketRequestSettings).</summary>
    public interface IRequestSettingsController
    {
        List<RequestSetting> GetContent();
        List<RequestSetting> GetContentBySearch(string searchQuery);
        void OpenRequestSettingForm(RequestSetting setting, IWin32Window owner);
        void OpenMailOutResponseInstruction();
    }
}

namespace GARTARO.PacketRequest.Forms.Interfaces
{
    /// <summary>The window that shows a request page.</summary>
    public interface IWebForm
    {
        PacketRequestKind PacketRequestKind { get; set; }
        object Invoke(Delegate method);
        void InvokeScript(string script, params object[] args);
        void InvokeSuccess(Guid id, object resultObj);
        void ChangeExternal(IPacketRequestExternal external);
        void Close();
    }

    /// <summary>The object a request page calls.</summary>
    public interface IPacketRequestExternal
    {
        IWebForm View { get; set; }
    }

    public interface IUnionPacketRequestExternal : IPacketRequestExternal { }

    public interface IBankPacketRequestExternal : IPacketRequestExternal { }
}
