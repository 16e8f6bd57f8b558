using System.IO;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>
/// The page of the EFRSB message dialog (081's PathHelper under the program folder) is in the build output.
/// </summary>
public class WebPagesTests
{
    [Fact]
    public void The_message_dialog_page_is_in_the_output()
    {
        Assert.True(File.Exists(PathHelper.GetPath("dataAboutMessageEfrsb.index.html")));
    }
}
