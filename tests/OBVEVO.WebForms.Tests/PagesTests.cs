using System.IO;
using System.Linq;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// Every page that compiled code opens through a PathHelper property is in the build output beside the library
/// (subsidiaryMain.index.html, FormSubsidiaryMain, ships with 139).
/// </summary>
public class PagesTests
{
    [Fact]
    public void EveryPageThePathHelperGivesIsBesideTheLibrary()
    {
        var pages = new[]
        {
            PathHelper.Index, PathHelper.DebtorBankPacketRequest, PathHelper.AssemblyIndex, PathHelper.CommAssemblyIndex,
            PathHelper.AssmblyWorkerIndex, PathHelper.AssemblyDevelopersIndex, PathHelper.RegistryIndex, PathHelper.FaPhysBancrDocIndexPath,
            PathHelper.FaWebAppIndexPath, PathHelper.FaPersonParamsIndexPath, PathHelper.DebtorIndex, PathHelper.BankruptcyPetitionPhysicalPath,
            PathHelper.CreateProcedureHtmlPath, PathHelper.FastCreateProcedureHtmlPath, PathHelper.ExchangeNewProcedureHtmlPath,
            PathHelper.FormationRegisterCreditorsClaimsHtmlPath, PathHelper.TermsNewProcedureHtmlPath, PathHelper.MassRepaymentHtmlPath,
            PathHelper.FormDebtorDebtRegister, PathHelper.FormDebtorDebtProps, PathHelper.FormRepaymentDebtorDebt, PathHelper.FormDebtExact,
            PathHelper.FormDebtExactAdd, PathHelper.FormDebtDeduct, PathHelper.FormAddRepayment, PathHelper.FormListDebtorsDebtForIncome,
            PathHelper.FormLivingWageMain, PathHelper.FormLivingWageMainEditRegion, PathHelper.FormDebtorIncomeHtmlPath,
            PathHelper.PacketRequestHtmlPath, PathHelper.BiddingHtmlPath, PathHelper.PlanningSectionPath, PathHelper.ManagerTaskListHtmlPath,
            PathHelper.ManagerTaskPropsHtmlPath, PathHelper.CourtDocsHtmlPath, PathHelper.DataExchangeHtmlPath,
            PathHelper.AccountTransactionIncomePath, PathHelper.AccountTransactionOutcomePath, PathHelper.AccountTransactionTransferPath,
            PathHelper.ManagerSearchIndexPath, PathHelper.AdditionManagerIndexPath, PathHelper.TrialExpiredIndexPath,
            PathHelper.SubscriptionExpiredIndexPath, PathHelper.BlockingWorkplaceIndexPath, PathHelper.WorkersNotificationPath,
            PathHelper.DebtorCardPropsIndexPath, PathHelper.ManagerReportPreviewIndexPath, PathHelper.ManagerReportPreviewPersonalIndexPath,
            PathHelper.ManagerReportAttachedDocsIndexPath, PathHelper.ManagerProcedureProps, PathHelper.ManagerProcedureMove,
            PathHelper.AddressIndex, PathHelper.DebtorAccountPropsIndex, PathHelper.AccountPropsIndex, PathHelper.DealsIndex,
            PathHelper.RecipientsPropsIndex, PathHelper.FedresursMessagePreparePath, PathHelper.DocumentHeaderPreviewPath,
            PathHelper.PersonalPropertySection, PathHelper.ExportExcelProps, PathHelper.ProcedureContinueHistory,
            PathHelper.CreditorMeetingNotification, PathHelper.AddressForm, PathHelper.PassportPropsForm, PathHelper.CreditorsNotificationForm,
            PathHelper.MaintenanceIndex, PathHelper.PremiseProps, PathHelper.RegistryOwner
        };
        // A page's query part is no part of its file name; the backslash paths load on Windows as they stand.
        var missing = pages.Select(page => page.Split('?')[0].Replace('\\', Path.DirectorySeparatorChar))
            .Where(file => !File.Exists(file)).ToList();
        Assert.True(missing.Count == 0, "Missing: " + string.Join(", ", missing.Select(file => file.Substring(PathHelper.FormsPath.Length))));
    }
}
