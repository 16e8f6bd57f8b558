using System;
using System.IO;
using Xunit;

/// <summary>
/// The relative's page is in the build output, in html/Forms beside the assemblies, where the program's caller
/// (140's DebtorForm with 081's PathHelper.FormsPath) points the relative dialog.
/// </summary>
public class WebPagesTests
{
    [Fact]
    public void The_relative_page_is_in_the_output()
    {
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html/Forms", "relativeProps.index.html")));
    }
}
