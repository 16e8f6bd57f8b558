using System.IO;
using System.Linq;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// The pages 117's forms open (081's PathHelper under the program folder) are in the build output.
/// </summary>
public class WebPagesTests
{
    [Fact]
    public void Every_page_the_forms_open_is_in_the_output()
    {
        var pages = new[] { "measureEdit.index.html", "restructuringPlanInfo.index.html", "validationReportInfo.index.html" };

        Assert.Empty(pages.Where(page => !File.Exists(PathHelper.GetPath(page))));
    }
}
