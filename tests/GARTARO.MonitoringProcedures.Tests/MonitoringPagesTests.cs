using System;
using System.IO;
using GARTARO.MonitoringProcedures.CreditorClaim;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>The monitoring tabs' pages and the Kommersant submission page (program folder/html/Forms) ship in the build output.</summary>
public class MonitoringPagesTests
{
    [Fact]
    public void The_pages_of_the_monitoring_tabs_are_in_the_build_output()
    {
        // The procedures and Kommersant tabs get their paths from the program (UCProcedureSelector), the others build their own.
        var pages = new[]
        {
            new Uri(Path.Combine(PathHelper.FormsPath, @"MonitoringProcedures\tabs\proceduresListTab.index.html")),
            new Uri(Path.Combine(PathHelper.FormsPath, @"MonitoringProcedures\tabs\kommersantMessagesTab.index.html")),
            new Uri(PathHelper.GetPath(@"MonitoringProcedures\tabsForms\submitionKommersant.index.html")),
            new CreditorClaimTabExternal(null).TabHtmlURI,
            new IntroductionOfTheProcedureTabExternal(null).TabHtmlURI,
        };
        foreach (var page in pages)
        {
            Assert.True(File.Exists(page.LocalPath), page.LocalPath);
        }
    }
}
