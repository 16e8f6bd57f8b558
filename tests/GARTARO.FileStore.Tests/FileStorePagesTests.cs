using System;
using System.IO;
using Xunit;

/// <summary>The pages the document scan windows open (program folder/html/Forms) ship in the build output.</summary>
public class FileStorePagesTests
{
    [Fact]
    public void The_pages_the_document_scan_windows_open_are_in_the_build_output()
    {
        foreach (var page in new[] { "addDocument.index.html", "documentScansPreview.index.html" })
        {
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "html", "Forms", page)), page);
        }
    }
}
