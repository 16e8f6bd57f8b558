using System;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Threading;
using Xunit;

public class ZipEncodingTests
{
    /// <summary>
    /// The tool opens an archive (MailListController.ExtractZip) with the encoding ZipEncoding.Determine picks.
    /// An archive written in the OEM code page whose only non-ASCII names are its folders must not be read as UTF-8.
    /// </summary>
    [Fact]
    public void An_archive_with_only_its_folder_names_in_the_OEM_code_page_is_read_in_that_code_page()
    {
        var zip = Path.Combine(Path.GetTempPath(), "mirenor-" + Guid.NewGuid().ToString("N") + ".zip");
        var culture = Thread.CurrentThread.CurrentCulture;
        try
        {
            using (var archive = ZipFile.Open(zip, ZipArchiveMode.Create, Encoding.GetEncoding(866)))
            {
                archive.CreateEntry("Письма/");
                archive.CreateEntry("Письма/letter1.pdf");
            }
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");

            var determine = Type.GetType("MIRENOR.App.Core.ZIP.ZipEncoding, MIRENOR.App", true).GetMethod("Determine");
            var encoding = (Encoding)determine.Invoke(null, new object[] { zip });

            Assert.Equal(866, encoding.CodePage);
        }
        finally
        {
            Thread.CurrentThread.CurrentCulture = culture;
            File.Delete(zip);
        }
    }
}
