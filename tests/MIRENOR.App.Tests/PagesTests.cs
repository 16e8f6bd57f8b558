using System;
using System.IO;
using Xunit;

public class PagesTests
{
    /// <summary>
    /// The tool's forms (FormMailList, FormMailProps, FormMailAdditionalProps) and ZipController's signature dialog load
    /// mirenor.app/index.html under Settings.WebFormRootHtmlPath, where the tool's build output puts it.
    /// </summary>
    [Fact]
    public void ThePageTheFormsOpenIsInTheBuildOutput()
    {
        var root = (string)Type.GetType("MIRENOR.App.Settings, MIRENOR.App", true).GetProperty("WebFormRootHtmlPath").GetValue(null);
        Assert.True(File.Exists(Path.Combine(root, "mirenor.app", "index.html")));
    }
}
