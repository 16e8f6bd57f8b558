using System.IO;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>The pages the mass report windows open (PathHelper.GetPath) ship in the build output.</summary>
public class MassReportPagesTests
{
    [Fact]
    public void The_pages_the_mass_report_windows_open_are_in_the_build_output()
    {
        // The mass report page renders the reports with the background-tasks report script.
        foreach (var page in new[] { "massReport.index.html", "attachedDocsArbitr.index.html", "packetReports.index.html",
            Path.Combine("BackgroundTasks", "backgroundTasks.index.html"), Path.Combine("BackgroundTasks", "scripts", "managerReportAU.js") })
        {
            Assert.True(File.Exists(PathHelper.GetPath(page)), page);
        }
    }
}
