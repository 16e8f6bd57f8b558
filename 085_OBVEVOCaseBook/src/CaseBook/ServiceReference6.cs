#pragma warning disable 1591

namespace OBVEVO.CaseBook.CaseBook {
    
    
    /// <summary>
    /// The contract name and the empty namespace decide the element names on the wire, so changing
    /// either breaks compatibility with the service.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [global::System.SerializableAttribute()]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    [global::System.Runtime.Serialization.DataContractAttribute(Name="GetBankruptMessageAttachmentRequest", Namespace="")]
    public class GetBankruptMessageAttachmentRequest : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        /// <summary>
        /// The [Serializable] formatter skips this field, while the data contract serializer
        /// handles unknown members through IExtensibleDataObject instead.
        /// </summary>
        [global::System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        /// <summary>
        /// Under [Serializable] version tolerance, a payload without this field deserializes it as
        /// 0 instead of failing.
        /// </summary>
        [global::System.Runtime.Serialization.OptionalFieldAttribute()]
        private int AttachmentIdField;
        
        /// <summary>
        /// Holds any members received that this class does not declare, so they are written back
        /// out if the same object is serialized again; it is hidden from designers' property grids.
        /// </summary>
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        /// <summary>
        /// With no explicit settings, the member is neither required nor omitted at its default, so
        /// an unset id is sent as 0.
        /// </summary>
        [global::System.Runtime.Serialization.DataMemberAttribute()]
        public int AttachmentId {
            get {
                return this.AttachmentIdField;
            }
            set {
                // PropertyChanged fires only on a real change: setting 5 and then 5 again raises
                // it once.
                if ((this.AttachmentIdField.Equals(value) != true)) {
                    this.AttachmentIdField = value;
                    this.RaisePropertyChanged("AttachmentId");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName) {
            // Copying the delegate to a local first means a handler removed on another thread
            // between the check and the call cannot cause a NullReferenceException.
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

    /// <summary>
    /// ClientBase owns the underlying channel; once that channel faults it cannot be reused, so the
    /// client should be closed or aborted and a new one created.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerStepThroughAttribute()]
    public class WebServiceClient : System.ServiceModel.ClientBase<OBVEVO.CaseBook.CaseBook.WebService>, OBVEVO.CaseBook.CaseBook.WebService {
        
        /// <summary>
        /// Uses the one client endpoint configured for this contract in the application
        /// configuration.
        /// </summary>
        public WebServiceClient() {
        }
        
        /// <summary>
        /// The name must match an endpoint element in the configuration, which supplies both
        /// binding and address.
        /// </summary>
        public WebServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <summary>
        /// Binding and behaviors come from the named configuration, while the given address
        /// replaces the configured one.
        /// </summary>
        public WebServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public WebServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <summary>
        /// Needs no configuration file: binding and address are both given in code.
        /// </summary>
        public WebServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        /// <summary>
        /// Like every operation here, this blocks until the reply arrives, and service faults,
        /// timeouts and communication errors surface as exceptions from this call.
        /// </summary>
        public OBVEVO.CaseBook.CaseBook.ShortCheckBankruptInfo[] CheckShortBankruptInfo(OBVEVO.CaseBook.CaseBook.CheckShortBankruptInfoRequest request) {
            return base.Channel.CheckShortBankruptInfo(request);
        }
        
        /// <summary>
        /// The PagedResultOf... types wrap one page of results; the paging fields are set on the
        /// request type.
        /// </summary>
        public OBVEVO.CaseBook.CaseBook.PagedResultOfSearchMagistratesCourtInfoNcCATIYq SearchMagistratesCourt(OBVEVO.CaseBook.CaseBook.SearchMagistratesCourtRequest request) {
            return base.Channel.SearchMagistratesCourt(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.MagistratesCourtCase GetMagistratesCourtCase(OBVEVO.CaseBook.CaseBook.MagistratesCourtCaseRequest request) {
            return base.Channel.GetMagistratesCourtCase(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.ContractInfo[] GetStateContracts(OBVEVO.CaseBook.CaseBook.ContractInfoRequest request) {
            return base.Channel.GetStateContracts(request);
        }
        
        /// <summary>
        /// Returns nothing, so success is known only from the absence of an exception.
        /// </summary>
        public void Logon(OBVEVO.CaseBook.CaseBook.LogonRequest request) {
            base.Channel.Logon(request);
        }
        
        public string CheckLink(string input) {
            return base.Channel.CheckLink(input);
        }
        
        public void RefreshRights() {
            base.Channel.RefreshRights();
        }
        
        public string CheckFault(int code) {
            return base.Channel.CheckFault(code);
        }
        
        public void CheckHealth() {
            base.Channel.CheckHealth();
        }
        
        public string CheckForbidden(string input) {
            return base.Channel.CheckForbidden(input);
        }
        
        public string[] GetMethods() {
            return base.Channel.GetMethods();
        }
        
        public OBVEVO.CaseBook.CaseBook.RequestStatRow[] GetRequestStat(OBVEVO.CaseBook.CaseBook.GetRequestStatRequest request) {
            return base.Channel.GetRequestStat(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfOrganizationCatalogInfoNcCATIYq GetOrganizationsCatalog(OBVEVO.CaseBook.CaseBook.GetOrganizationsCatalogRequest request) {
            return base.Channel.GetOrganizationsCatalog(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.OrganizationCard GetOrganizationCard(OBVEVO.CaseBook.CaseBook.OrganizationCardRequest request) {
            return base.Channel.GetOrganizationCard(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfShortOrganizationInfoNcCATIYq SearchOrganization(OBVEVO.CaseBook.CaseBook.SearchOrganizationRequest request) {
            return base.Channel.SearchOrganization(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.AffiliationInfo GetAffiliationInfo(OBVEVO.CaseBook.CaseBook.GetAffiliationInfoRequest request) {
            return base.Channel.GetAffiliationInfo(request);
        }
        
        public int[] GetAccessibleAccountingInfoYears(OBVEVO.CaseBook.CaseBook.AccessibleAccountingInfoYearsRequest request) {
            return base.Channel.GetAccessibleAccountingInfoYears(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.AccountingInfo GetAccountingInfo(OBVEVO.CaseBook.CaseBook.AccountingInfoRequest request) {
            return base.Channel.GetAccountingInfo(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.OrganizationMessages GetOrganizationMessages(OBVEVO.CaseBook.CaseBook.GetOrganizationMessagesRequest request) {
            return base.Channel.GetOrganizationMessages(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.ExecutoryProcessesResponse GetExecutoryProcesses(OBVEVO.CaseBook.CaseBook.ExecutoryProcessesRequest request) {
            return base.Channel.GetExecutoryProcesses(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.BankruptMessagesResponse GetBankruptMessages(OBVEVO.CaseBook.CaseBook.BankruptMessagesRequest request) {
            return base.Channel.GetBankruptMessages(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfShortBankruptInfoNcCATIYq SearchCaseCitizenBankruptcy(OBVEVO.CaseBook.CaseBook.SearchCaseCitizenBankruptcyRequest request) {
            return base.Channel.SearchCaseCitizenBankruptcy(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfShortCaseInfoNcCATIYq SearchCaseArbitr(OBVEVO.CaseBook.CaseBook.SearchCaseArbitrRequest request) {
            return base.Channel.SearchCaseArbitr(request);
        }

        /// <summary>
        /// Takes the same request type as SearchCaseArbitr, so one criteria object can be used for
        /// both the search and its statistics.
        /// </summary>
        public OBVEVO.CaseBook.CaseBook.StatItem[] StatCaseArbitr(OBVEVO.CaseBook.CaseBook.SearchCaseArbitrRequest request) {
            return base.Channel.StatCaseArbitr(request);
        }

        /// <summary>
        /// GetArbitrSessions, GetArbitrSessionsV2 and GetCaseDocumentsArbitr all accept
        /// GetArbitrSessionsRequest, but the V2 method returns a different result type.
        /// </summary>
        public OBVEVO.CaseBook.CaseBook.CaseSessions GetArbitrSessions(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request) {
            return base.Channel.GetArbitrSessions(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.CaseSessionsV2 GetArbitrSessionsV2(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request) {
            return base.Channel.GetArbitrSessionsV2(request);
        }
        
        /// <summary>
        /// The caller receives an open stream and must read it and dispose it; the reply is
        /// complete only once the stream has been read.
        /// </summary>
        public System.IO.Stream GetCaseDocumentsArbitr(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request) {
            return base.Channel.GetCaseDocumentsArbitr(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfDocumentInfoNcCATIYq GetCaseDocumentsArbitrEx(OBVEVO.CaseBook.CaseBook.GetShortDocumentsRequest request) {
            return base.Channel.GetCaseDocumentsArbitrEx(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfDocumentInfoV2NcCATIYq GetCaseDocumentsArbitrExV2(OBVEVO.CaseBook.CaseBook.GetCaseDocumentsArbitrExV2Request request) {
            return base.Channel.GetCaseDocumentsArbitrExV2(request);
        }
        
        /// <summary>
        /// Documents are addressed by Guid rather than by a request object.
        /// </summary>
        public System.IO.Stream GetPdfDocument(System.Guid id) {
            return base.Channel.GetPdfDocument(id);
        }
        
        public OBVEVO.CaseBook.CaseBook.CaseCard GetCaseCard(OBVEVO.CaseBook.CaseBook.CaseCardRequest request) {
            return base.Channel.GetCaseCard(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.AppealedDocuments GetAppealedDocuments(OBVEVO.CaseBook.CaseBook.GetAppealedDocumentsRequest request) {
            return base.Channel.GetAppealedDocuments(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.GetBankruptStagesHistoryResponse GetBankruptStagesHistory(OBVEVO.CaseBook.CaseBook.GetBankruptStagesHistoryRequest request) {
            return base.Channel.GetBankruptStagesHistory(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.ClaimAmountsResponse GetCreditorClaimAmounts(OBVEVO.CaseBook.CaseBook.ClaimAmountsRequest request) {
            return base.Channel.GetCreditorClaimAmounts(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PagedResultOfShortCaseInfoCommonNcCATIYq SearchCaseCommon(OBVEVO.CaseBook.CaseBook.SearchCaseCommonRequest request) {
            return base.Channel.SearchCaseCommon(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.CaseInfoCommon GetCaseCommon(System.Guid caseId) {
            return base.Channel.GetCaseCommon(caseId);
        }
        
        /// <summary>
        /// Returns a Guid of the same type as the requestId taken by FnsExcerptUlResult,
        /// FnsExcerptIpResult and FnsExcerptPdf, so this call comes first and its result is passed
        /// to those three.
        /// </summary>
        public System.Guid FnsExcerptRequest(OBVEVO.CaseBook.CaseBook.FnsExcerptRequest request) {
            return base.Channel.FnsExcerptRequest(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.FullULInfoV2 FnsExcerptUlResult(System.Guid requestId) {
            return base.Channel.FnsExcerptUlResult(requestId);
        }
        
        public OBVEVO.CaseBook.CaseBook.FullFLInfoV2 FnsExcerptIpResult(System.Guid requestId) {
            return base.Channel.FnsExcerptIpResult(requestId);
        }
        
        public System.IO.Stream FnsExcerptPdf(System.Guid requestId) {
            return base.Channel.FnsExcerptPdf(requestId);
        }
        
        /// <summary>
        /// The V2 and V3 methods each take their own request type, FnsExcerptRequestV2 or
        /// FnsExcerptRequestV3, so a request object cannot be passed across versions.
        /// </summary>
        public OBVEVO.CaseBook.CaseBook.СвЮЛ FnsExcerptUlV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request) {
            return base.Channel.FnsExcerptUlV2(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвЮЛ FnsExcerptUlV3(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV3 request) {
            return base.Channel.FnsExcerptUlV3(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.ФайлДокументСвИП FnsExcerptIpV3(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV3 request) {
            return base.Channel.FnsExcerptIpV3(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.СвИП FnsExcerptIpV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request) {
            return base.Channel.FnsExcerptIpV2(request);
        }
        
        /// <summary>
        /// Like FnsExcerptPdf, this returns a stream that the caller must read and dispose.
        /// </summary>
        public System.IO.Stream FnsExcerptPdfV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request) {
            return base.Channel.FnsExcerptPdfV2(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.RiskFactorsInfo GetRiskFactors(OBVEVO.CaseBook.CaseBook.RiskFactorsRequest request) {
            return base.Channel.GetRiskFactors(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.PledgeCard GetPledgeCard(OBVEVO.CaseBook.CaseBook.GetPledgeCardRequest request) {
            return base.Channel.GetPledgeCard(request);
        }
        
        public OBVEVO.CaseBook.CaseBook.SearchPledgesResponse SearchPledges(OBVEVO.CaseBook.CaseBook.SearchPledgesRequest request) {
            return base.Channel.SearchPledges(request);
        }
        
        /// <summary>
        /// Takes the request defined above; if AttachmentId was never set, the service receives 0.
        /// </summary>
        public System.IO.Stream GetBankruptMessageAttachment(OBVEVO.CaseBook.CaseBook.GetBankruptMessageAttachmentRequest request) {
            return base.Channel.GetBankruptMessageAttachment(request);
        }
    }
}
