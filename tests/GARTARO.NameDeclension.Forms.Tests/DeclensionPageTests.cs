using System.IO;
using OBVEVO.WebForms.Helpers;
using Xunit;

/// <summary>The page the name declension window opens (PathHelper.GetPath) ships in the build output.</summary>
public class DeclensionPageTests
{
    [Fact]
    public void The_declension_page_is_in_the_build_output()
    {
        Assert.True(File.Exists(PathHelper.GetPath("declension.index.html")));
    }
}
