namespace OBVEVO.CaseBook.CaseBook {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвРождЕГРЮЛТипПрДатаРожд", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum СвРождЕГРЮЛТипПрДатаРожд : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.SerializableAttribute()]
    [System.Runtime.Serialization.DataContractAttribute(Name="СвНедДанУчрТипПризнНедДанУчр", Namespace="http://schemas.datacontract.org/2004/07/Casebook.API.WebService.Fns.v3.Egrul")]
    public enum СвНедДанУчрТипПризнНедДанУчр : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item1 = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item2 = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        Item3 = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="CaseBook.WebService")]
    public interface WebService {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/CheckShortBankruptInfo", ReplyAction="http://tempuri.org/WebService/CheckShortBankruptInfoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/CheckShortBankruptInfoFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ShortCheckBankruptInfo[] CheckShortBankruptInfo(OBVEVO.CaseBook.CaseBook.CheckShortBankruptInfoRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchMagistratesCourt", ReplyAction="http://tempuri.org/WebService/SearchMagistratesCourtResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchMagistratesCourtFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfSearchMagistratesCourtInfoNcCATIYq SearchMagistratesCourt(OBVEVO.CaseBook.CaseBook.SearchMagistratesCourtRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetMagistratesCourtCase", ReplyAction="http://tempuri.org/WebService/GetMagistratesCourtCaseResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetMagistratesCourtCaseFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.MagistratesCourtCase GetMagistratesCourtCase(OBVEVO.CaseBook.CaseBook.MagistratesCourtCaseRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetStateContracts", ReplyAction="http://tempuri.org/WebService/GetStateContractsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetStateContractsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ContractInfo[] GetStateContracts(OBVEVO.CaseBook.CaseBook.ContractInfoRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/Logon", ReplyAction="http://tempuri.org/WebService/LogonResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/LogonFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        void Logon(OBVEVO.CaseBook.CaseBook.LogonRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/CheckLink", ReplyAction="http://tempuri.org/WebService/CheckLinkResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/CheckLinkFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        string CheckLink(string input);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/RefreshRights", ReplyAction="http://tempuri.org/WebService/RefreshRightsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/RefreshRightsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        void RefreshRights();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/CheckFault", ReplyAction="http://tempuri.org/WebService/CheckFaultResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/CheckFaultFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        string CheckFault(int code);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/CheckHealth", ReplyAction="http://tempuri.org/WebService/CheckHealthResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/CheckHealthFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        void CheckHealth();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/CheckForbidden", ReplyAction="http://tempuri.org/WebService/CheckForbiddenResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/CheckForbiddenFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        string CheckForbidden(string input);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetMethods", ReplyAction="http://tempuri.org/WebService/GetMethodsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetMethodsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        string[] GetMethods();
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetRequestStat", ReplyAction="http://tempuri.org/WebService/GetRequestStatResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetRequestStatFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.RequestStatRow[] GetRequestStat(OBVEVO.CaseBook.CaseBook.GetRequestStatRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetOrganizationsCatalog", ReplyAction="http://tempuri.org/WebService/GetOrganizationsCatalogResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetOrganizationsCatalogFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfOrganizationCatalogInfoNcCATIYq GetOrganizationsCatalog(OBVEVO.CaseBook.CaseBook.GetOrganizationsCatalogRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetOrganizationCard", ReplyAction="http://tempuri.org/WebService/GetOrganizationCardResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetOrganizationCardFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.OrganizationCard GetOrganizationCard(OBVEVO.CaseBook.CaseBook.OrganizationCardRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchOrganization", ReplyAction="http://tempuri.org/WebService/SearchOrganizationResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchOrganizationFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfShortOrganizationInfoNcCATIYq SearchOrganization(OBVEVO.CaseBook.CaseBook.SearchOrganizationRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetAffiliationInfo", ReplyAction="http://tempuri.org/WebService/GetAffiliationInfoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetAffiliationInfoFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.AffiliationInfo GetAffiliationInfo(OBVEVO.CaseBook.CaseBook.GetAffiliationInfoRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetAccessibleAccountingInfoYears", ReplyAction="http://tempuri.org/WebService/GetAccessibleAccountingInfoYearsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetAccessibleAccountingInfoYearsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        int[] GetAccessibleAccountingInfoYears(OBVEVO.CaseBook.CaseBook.AccessibleAccountingInfoYearsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetAccountingInfo", ReplyAction="http://tempuri.org/WebService/GetAccountingInfoResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetAccountingInfoFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.AccountingInfo GetAccountingInfo(OBVEVO.CaseBook.CaseBook.AccountingInfoRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetOrganizationMessages", ReplyAction="http://tempuri.org/WebService/GetOrganizationMessagesResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetOrganizationMessagesFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.OrganizationMessages GetOrganizationMessages(OBVEVO.CaseBook.CaseBook.GetOrganizationMessagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetExecutoryProcesses", ReplyAction="http://tempuri.org/WebService/GetExecutoryProcessesResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetExecutoryProcessesFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ExecutoryProcessesResponse GetExecutoryProcesses(OBVEVO.CaseBook.CaseBook.ExecutoryProcessesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetBankruptMessages", ReplyAction="http://tempuri.org/WebService/GetBankruptMessagesResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetBankruptMessagesFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.BankruptMessagesResponse GetBankruptMessages(OBVEVO.CaseBook.CaseBook.BankruptMessagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchCaseCitizenBankruptcy", ReplyAction="http://tempuri.org/WebService/SearchCaseCitizenBankruptcyResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchCaseCitizenBankruptcyFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfShortBankruptInfoNcCATIYq SearchCaseCitizenBankruptcy(OBVEVO.CaseBook.CaseBook.SearchCaseCitizenBankruptcyRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchCaseArbitr", ReplyAction="http://tempuri.org/WebService/SearchCaseArbitrResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchCaseArbitrFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfShortCaseInfoNcCATIYq SearchCaseArbitr(OBVEVO.CaseBook.CaseBook.SearchCaseArbitrRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/StatCaseArbitr", ReplyAction="http://tempuri.org/WebService/StatCaseArbitrResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/StatCaseArbitrFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.StatItem[] StatCaseArbitr(OBVEVO.CaseBook.CaseBook.SearchCaseArbitrRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetArbitrSessions", ReplyAction="http://tempuri.org/WebService/GetArbitrSessionsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetArbitrSessionsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.CaseSessions GetArbitrSessions(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetArbitrSessionsV2", ReplyAction="http://tempuri.org/WebService/GetArbitrSessionsV2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetArbitrSessionsV2FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.CaseSessionsV2 GetArbitrSessionsV2(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCaseDocumentsArbitr", ReplyAction="http://tempuri.org/WebService/GetCaseDocumentsArbitrResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCaseDocumentsArbitrFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.IO.Stream GetCaseDocumentsArbitr(OBVEVO.CaseBook.CaseBook.GetArbitrSessionsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCaseDocumentsArbitrEx", ReplyAction="http://tempuri.org/WebService/GetCaseDocumentsArbitrExResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCaseDocumentsArbitrExFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfDocumentInfoNcCATIYq GetCaseDocumentsArbitrEx(OBVEVO.CaseBook.CaseBook.GetShortDocumentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCaseDocumentsArbitrExV2", ReplyAction="http://tempuri.org/WebService/GetCaseDocumentsArbitrExV2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCaseDocumentsArbitrExV2FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfDocumentInfoV2NcCATIYq GetCaseDocumentsArbitrExV2(OBVEVO.CaseBook.CaseBook.GetCaseDocumentsArbitrExV2Request request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetPdfDocument", ReplyAction="http://tempuri.org/WebService/GetPdfDocumentResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetPdfDocumentFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.IO.Stream GetPdfDocument(System.Guid id);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCaseCard", ReplyAction="http://tempuri.org/WebService/GetCaseCardResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCaseCardFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.CaseCard GetCaseCard(OBVEVO.CaseBook.CaseBook.CaseCardRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetAppealedDocuments", ReplyAction="http://tempuri.org/WebService/GetAppealedDocumentsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetAppealedDocumentsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.AppealedDocuments GetAppealedDocuments(OBVEVO.CaseBook.CaseBook.GetAppealedDocumentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetBankruptStagesHistory", ReplyAction="http://tempuri.org/WebService/GetBankruptStagesHistoryResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetBankruptStagesHistoryFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.GetBankruptStagesHistoryResponse GetBankruptStagesHistory(OBVEVO.CaseBook.CaseBook.GetBankruptStagesHistoryRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCreditorClaimAmounts", ReplyAction="http://tempuri.org/WebService/GetCreditorClaimAmountsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCreditorClaimAmountsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ClaimAmountsResponse GetCreditorClaimAmounts(OBVEVO.CaseBook.CaseBook.ClaimAmountsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchCaseCommon", ReplyAction="http://tempuri.org/WebService/SearchCaseCommonResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchCaseCommonFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PagedResultOfShortCaseInfoCommonNcCATIYq SearchCaseCommon(OBVEVO.CaseBook.CaseBook.SearchCaseCommonRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetCaseCommon", ReplyAction="http://tempuri.org/WebService/GetCaseCommonResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetCaseCommonFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.CaseInfoCommon GetCaseCommon(System.Guid caseId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptRequest", ReplyAction="http://tempuri.org/WebService/FnsExcerptRequestResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptRequestFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.Guid FnsExcerptRequest(OBVEVO.CaseBook.CaseBook.FnsExcerptRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptUlResult", ReplyAction="http://tempuri.org/WebService/FnsExcerptUlResultResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptUlResultFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.FullULInfoV2 FnsExcerptUlResult(System.Guid requestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptIpResult", ReplyAction="http://tempuri.org/WebService/FnsExcerptIpResultResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptIpResultFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.FullFLInfoV2 FnsExcerptIpResult(System.Guid requestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptPdf", ReplyAction="http://tempuri.org/WebService/FnsExcerptPdfResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptPdfFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.IO.Stream FnsExcerptPdf(System.Guid requestId);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptUlV2", ReplyAction="http://tempuri.org/WebService/FnsExcerptUlV2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptUlV2FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.СвЮЛ FnsExcerptUlV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptUlV3", ReplyAction="http://tempuri.org/WebService/FnsExcerptUlV3Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptUlV3FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ФайлДокументСвЮЛ FnsExcerptUlV3(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV3 request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptIpV3", ReplyAction="http://tempuri.org/WebService/FnsExcerptIpV3Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptIpV3FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.ФайлДокументСвИП FnsExcerptIpV3(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV3 request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptIpV2", ReplyAction="http://tempuri.org/WebService/FnsExcerptIpV2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptIpV2FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.СвИП FnsExcerptIpV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/FnsExcerptPdfV2", ReplyAction="http://tempuri.org/WebService/FnsExcerptPdfV2Response")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/FnsExcerptPdfV2FaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.IO.Stream FnsExcerptPdfV2(OBVEVO.CaseBook.CaseBook.FnsExcerptRequestV2 request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetRiskFactors", ReplyAction="http://tempuri.org/WebService/GetRiskFactorsResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetRiskFactorsFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.RiskFactorsInfo GetRiskFactors(OBVEVO.CaseBook.CaseBook.RiskFactorsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetPledgeCard", ReplyAction="http://tempuri.org/WebService/GetPledgeCardResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetPledgeCardFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.PledgeCard GetPledgeCard(OBVEVO.CaseBook.CaseBook.GetPledgeCardRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/SearchPledges", ReplyAction="http://tempuri.org/WebService/SearchPledgesResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/SearchPledgesFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        OBVEVO.CaseBook.CaseBook.SearchPledgesResponse SearchPledges(OBVEVO.CaseBook.CaseBook.SearchPledgesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/WebService/GetBankruptMessageAttachment", ReplyAction="http://tempuri.org/WebService/GetBankruptMessageAttachmentResponse")]
        [System.ServiceModel.FaultContractAttribute(typeof(System.ServiceModel.FaultException<string>), Action="http://tempuri.org/WebService/GetBankruptMessageAttachmentFaultExceptionOf_StringFault", Name="FaultExceptionOf_StringFault", Namespace="")]
        System.IO.Stream GetBankruptMessageAttachment(OBVEVO.CaseBook.CaseBook.GetBankruptMessageAttachmentRequest request);
    }
}
