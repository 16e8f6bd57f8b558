using System.IO;
using System.Reflection;
using GARTARO.FileStore.Forms;
using Xunit;

/// <summary>The pages the document scan windows open (the address each window keeps in _formURL) ship in the build output.</summary>
public class FileStorePagesTests
{
    static string PageOf(object window) =>
        (string)window.GetType().GetField("_formURL", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(window);

    [Fact]
    public void The_pages_the_document_scan_windows_open_are_in_the_build_output()
    {
        using (var dialog = new AddSimpleDocumentForm(null))
        using (var tab = new UCDocumentScansTab())
        {
            Assert.True(File.Exists(PageOf(dialog)), PageOf(dialog));
            Assert.True(File.Exists(PageOf(tab)), PageOf(tab));
        }
    }
}
