using System;
using System.IO;
using Xunit;

public class PagesTests
{
    /// <summary>
    /// The tool's forms (FormMailList, FormMailProps, FormMailAdditionalProps) and ZipController's signature dialog load
    /// html/mirenor.app/index.html under the program's base folder (Settings.WebFormRootHtmlPath), where the tool's
    /// build output puts it, also beside these tests.
    /// </summary>
    [Fact]
    public void ThePageTheFormsOpenIsInTheBuildOutput()
    {
        Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "mirenor.app", "index.html")));
    }
}
