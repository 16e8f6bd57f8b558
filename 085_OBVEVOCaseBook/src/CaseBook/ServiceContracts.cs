// The data contracts of the CaseBook web service (an outside server with a sign-in) that the proxy
// (CaseBook/) sends and receives.
namespace OBVEVO.CaseBook.CaseBook {
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AccountingInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AccountingInfoRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AdministrationMessageContentDirector { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AffiliationType { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AppealedDocuments { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ArrayOfPledgedPropertyLotPledgedPropertyLot { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ArrayOfTradeResultLotTradeResultLot { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AssertReturningBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AuctionMessageLot { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class AuctionMessagePriceType { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class BankPaymentBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class BuyingPropertyBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseCardInstance {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Judge { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseCardSide {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Name { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Inn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Ogrn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Category { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseDurationProbabilitiesInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseInfoCommon { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseResultProbabilitiesInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseSessions { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseSide {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Inn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Name { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Category { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public int Type { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CaseType { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class Certificate { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ChangeAdministrationBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CheckShortBankruptInfoRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ClaimAmount {
        [System.Runtime.Serialization.DataMemberAttribute()] public int Id { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.Guid? DocumentId { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Creditor { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string CreditorInn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string CreditorOgrn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string CreditorAddress { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public int? Queue { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public bool? IsWellProvided { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? WellProvidedAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? DebtAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? FineAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? ForfeitAmounts { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? PenaltyAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? TaxAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal? TotalAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal GovernmentDutyAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal JudicalExpensesAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal MoralInjuryAmount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public decimal PercentsAmount { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ClaimAmountsRequest {
        [System.Runtime.Serialization.DataMemberAttribute()] public string CaseNumber { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ClaimAmountsResponse {
        [System.Runtime.Serialization.DataMemberAttribute()] public ClaimAmount[] ClaimsAmounts { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CommitteeResultBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ContractInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ContractInfoRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CourtAssertAcceptanceBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DeadNote { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DealParticipantNonRussian { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DealParticipantRussian { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DecisionType { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DeclarationPersonSubsidiaryBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DeliberateBankruptcySigns { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DemandAnnouncementBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DocumentInfo {
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime Date { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string FileName { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.Guid Id { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime? HearingDate { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string HearingPlace { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Court { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Type { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime? PublishDate { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string[] ContentTypes { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class EstimatesAndUnsoldAssetsBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class EstimatesCurrentExpensesBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ExecutoryProcessesRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ExecutoryProcessesResponse { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ExtensionAdministrationBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FakeBankruptcySigns { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class Filial { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FinancialStateInformationBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FnsExcerptRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FounderInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FuzzyModeEnum { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetAppealedDocumentsRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetArbitrSessionsRequest {
        [System.Runtime.Serialization.DataMemberAttribute()] public string CaseNumber { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime? DateFrom { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime? DateTo { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetBankruptStagesHistoryRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetBankruptStagesHistoryResponse { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetOrganizationMessagesRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetOrganizationsCatalogRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetPledgeCardRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class GetRequestStatRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ImpendingTransferAssetsBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class InformationAboutBankruptcyBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class InsuranceOrganizationInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class IntentionCreditOrgBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class LandPlot { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class LiabilitiesCreditOrgBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class Licence { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class LogonRequest {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Username { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Password { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MagistratesCourtCase { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MagistratesCourtCaseRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MeetingPartBuildResultBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MeetingResultBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MessageDataMessageInfoAppointAdministrationAuthorityCredentionalsLimitation { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MessageDataMessageInfoSaleContractResultFailureWinnerInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MessageDataMessageInfoSaleContractResultPurchaserInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MessageDataMessageInfoSaleContractResultSaleContractResultType { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MessageDataMessageInfoTerminationAdministrationCause { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class Note { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OKVD { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OrderAndTimingCalculationsBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OrganizationCard { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OrganizationCardRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OrganizationMessages { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OrganizationStatus { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class OtherBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PagedResultOfOrganizationCatalogInfoNcCATIYq { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PagedResultOfSearchMagistratesCourtInfoNcCATIYq { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PagedResultOfShortBankruptInfoNcCATIYq { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PagedResultOfShortCaseInfoCommonNcCATIYq { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PagedResultOfShortCaseInfoNcCATIYq {
        [System.Runtime.Serialization.DataMemberAttribute()] public int PagesCount { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public ShortCaseInfo[] Items { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PerformanceCreditOrgBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PledgeCard { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ProcessInventoryDebtorBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PropertyEvaluationReportBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class PropertyInventoryResultBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RemainingAssetsAndRightBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RepresentationFL { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RepresentationIP { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RepresentationULIn { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RepresentationULRF { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RequestStatRow { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RightUnsoldAssetBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RosFLFounderHeir { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchCaseArbitrRequest {
        [System.Runtime.Serialization.DataMemberAttribute()] public int Count { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public int Page { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public CaseSide[] Sides { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchCaseCitizenBankruptcyRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchCaseCommonRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchMagistratesCourtRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchPledgesRequest { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SearchPledgesResponse { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SelectionPurchaserAssetsBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SessionDocumentInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class SessionDocumentInfoV2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ShortCaseBankruptcyDebtor {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Name { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Inn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Ogrn { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string Address { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ShortCaseBankruptcyInfo {
        [System.Runtime.Serialization.DataMemberAttribute()] public string CaseStage { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public ShortCaseBankruptcyDebtor Debtor { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ShortCaseInfo {
        [System.Runtime.Serialization.DataMemberAttribute()] public string Number { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public string CourtName { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public System.DateTime? RegistrationDate { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public bool IsActive { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public CaseSide[] Sides { get; set; }
        [System.Runtime.Serialization.DataMemberAttribute()] public ShortCaseBankruptcyInfo Bancruptcy { get; set; }
    }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ShortCheckBankruptInfo { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class StatItem { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class TransferAssetsBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class TransferResponsibilitiesFundBankruptMessage { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class UncompletedBuildingProject { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ВидЗапТип { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ВидЗапТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ВидЗапТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ГРНИПДатаТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ДоляУстКапЕГРЮЛТип { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ДоляУстКапЕГРЮЛТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ДробьТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ИдГРНДатаТип { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ИдГРНДатаТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ИдГРНИПДатаТип { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class НаселПунктТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class РайонТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class РегионТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class РешСудТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвНОТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвНаимПодраздТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвОКВЭДТипПрВерсОКВЭД1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвОбремТип { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвОбремТипВидОбрем1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвРегОргТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвРегОргТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвУчетНОПодраздТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class СвЮЛЕГРЮЛТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class УдЛичнТипР { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class УлицаТип1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class УлицаТип2 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПКодВидИП { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПКодВидИП1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвАдрМЖ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвАдрЭлПочты { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвАдрЭлПочты1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвГражд { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвГражд1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаИспрПред { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПГРНИПДатаНедПред { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПСвСвид { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПСвСтатусЗап1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЗапЕГРИПСведПредДок { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЛицензияСвПриостЛиц { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвЛицензияСвПриостЛиц1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвОКВЭД { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвОКВЭДСвОКВЭДДоп { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвОКВЭДСвОКВЭДОсн { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвПравЖитРФ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвПрекращ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвПрекращ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвРегИП { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвРегИП1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвРегОрг1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвРегПФСвОргПФ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвРегФСССвОргФСС1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвСтатус1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвУчетНОСвНО1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвФЛ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвИПСвФЛПол { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвАдресЮЛСвНедАдресЮЛПризнНедАдресЮЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвАдресЮЛСведОтсутАдресЮЛПризнОтсутАдресЮЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвДержРеестрАО { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвЗапЕГРЮЛСвЗаявФЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвЗапЕГРЮЛСвСвид { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвЗапЕГРЮЛСвСтатусЗап { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвЗапЕГРЮЛСведПредДок { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвКФХПреем { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвКФХПреем1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвЛицензияСвПриостЛиц { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвНаимЮЛ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвОКВЭД { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвОКВЭД1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвОбрЮЛ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПодразд { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПодразд1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПредшСвЮЛсложнРеорг1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПреемСвЮЛсложнРеорг1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвПрекрЮЛ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвРегПФСвОргПФ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвРегФСССвОргФСС1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвРеоргСвРеоргЮЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвРеоргСвРеоргЮЛСостЮЛпосле1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвРеоргСвСтатус { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУпрОргСвНедДанУпрОргПризнНедДанУпрОрг { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУстКап { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредит { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрПИФСвНаимПИФ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрПИФСвУпрКомпПИФ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрРФСубМОВидНаимУчр { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвОргОсущПр { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрРФСубМОСвФЛОсущПр { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрФЛЛицоУпрНасл { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрФЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСвУчредитУчрФЛСвДовУпрЮЛ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСпрОПФ { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ФайлДокументСвЮЛСпрОПФ1 { }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public enum BankruptcyFinishState { [System.Runtime.Serialization.EnumMemberAttribute()] Done }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public enum RiskFactorsInfoStatusInfoStatusCode {  }
    [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class ParticipantBase : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; }
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        protected void RaisePropertyChanged(string propertyName) { System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChanged; if (handler != null) handler(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName)); }
    }
    public partial class RiskFactorsInfo { [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CbBankruptFoundersFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class CbDisqualifiedFoundersFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class DoubtfulEgrulInformationFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class FnsDisqualifiedFoundersFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class IntentionBankruptingFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MassRegistrationAddressFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MinimumCapitalFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class NoActualTaxReportFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class NoContactFactor { } [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class RegistrationDateFactor { } }
    public partial class RiskFactorsInfo { public partial class MassFoundersFactor { [System.Runtime.Serialization.DataContractAttribute(Namespace="")] public partial class MassFounderInfo { } } }
    public partial class RiskFactorsInfo { public partial class CbBankruptFounderOrganizationsFactor { public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; } private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler; } }
    public partial class RiskFactorsInfo { public partial class TaxDebtFactor { public System.Runtime.Serialization.ExtensionDataObject ExtensionData { get; set; } private System.ComponentModel.PropertyChangedEventHandler propertyChangedHandler; } }
    public partial class RiskFactorsInfo { public partial class FnsBankruptFoundersFactor { public partial class FnsBankruptFounderInfo { public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged; protected void RaisePropertyChanged(string propertyName) { System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChanged; if (handler != null) handler(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName)); } } } }
    public partial class RiskFactorsInfo { public partial class MassPhonesFactor { public partial class Organization { public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged; protected void RaisePropertyChanged(string propertyName) { System.ComponentModel.PropertyChangedEventHandler handler = this.PropertyChanged; if (handler != null) handler(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName)); } } } }
}
