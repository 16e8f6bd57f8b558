using System.IO;
using System.Linq;
using GARTARO.Data.CS.Documents.HtmlToDocument;
using GARTARO.Data.CS.EFRSB.Forms;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// The pages 032's forms and tabs open, each resolved as the form resolves it (081's PathHelper under the
/// program folder), and the document generator's page, header, styles and template are in the build output.
/// </summary>
public class WebPagesTests
{
    [Fact]
    public void Every_page_the_forms_open_is_in_the_output()
    {
        var pages = new[]
        {
            "analysis.index.html", "certificateForDocs.index.html", Path.Combine(FormCreditorSelectForEfsrb.WEB_FORM_FOLDER, "CreditorSelectForEfsrb.index.html"),
            "debtorAccountsTab.index.html", "debtorHeirProps.index.html", "expensesForSecuringCollateralProperty.index.html", "exportProps.index.html",
            "infoAboutFADebtorPhysical.index.html", "infoAboutTheAnalysisOfTheFinancialStatusOfDebtor.index.html", "kommersantRegister.index.html",
            "log.index.html", "managerAccount.index.html", "massMediaPublicationProps.index.html", "massiveRegisterProps.index.html",
            "massiveRepayments.index.html", "paidClaimsForSecuringCollateralProperty.index.html", "receivingPayments.index.html",
            "rpApiAuthData.index.html", "selectionCollateralProperty.index.html", "spouseProps.index.html", "suggestionVU.index.html",
            "workCalendar.index.html",
        };

        var files = pages.Select(PathHelper.GetPath).Concat(new[]
        {
            HtmlDocPathHelper.PathToDocGenerator, HtmlDocPathHelper.DefaultHeaderForWord, HtmlDocPathHelper.DefaultStylesForWord, HtmlDocPathHelper.ExtractFundBuilding,
        });

        Assert.Empty(files.Where(file => !File.Exists(file)));
    }
}
