using System;
using System.IO;
using System.IO.Compression;
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using MIRENOR.API.Service;
using Xunit;

public class PostalArchiveTests
{
    private static DeliveryDetails Letter(string file) => new DeliveryDetails
    {
        FILE_NAME = file,
        ADDRESSLINE_TO = "г. Москва, ул. Тверская, д. 1",
        RECIPIENT_TYPE = RecipientType.LegalEntity,
        RECIPIENT = "ООО Ромашка",
        INN = "7707083893",
        LETTER_REG_NUMBER = "1",
        MAILCATEGORY = MailCategory.Registered,
        ADDRESSLINE_RETURN = "г. Москва, ул. Арбат, д. 2"
    };

    [Fact]
    public void ArchiveMadeForTheLettersPassesValidationUntilAFileIsNotListed()
    {
        var root = Path.Combine(Path.GetTempPath(), "mirenor-" + Guid.NewGuid().ToString("N"));
        var work = Directory.CreateDirectory(Path.Combine(root, "work")).FullName;
        try
        {
            File.WriteAllText(Path.Combine(work, "letter1.pdf"), "%PDF-1.4 letter");
            var zip = Path.Combine(root, "archive.zip");

            MIRENORZipService.MakePostalArchive(new[] { Letter("letter1.pdf") }, work, zip);

            Assert.Equal(ZIPArchiveValidationErrors.None, ValidateZIPService.ValidateZIP(zip));

            using (var archive = ZipFile.Open(zip, ZipArchiveMode.Update))
            {
                archive.CreateEntry("letter2.pdf");
            }
            Assert.Equal(ZIPArchiveValidationErrors.HasFilesThatNotInExcel, ValidateZIPService.ValidateZIP(zip));
            Assert.Equal(ZIPArchiveValidationErrors.ZIPNotExist, ValidateZIPService.ValidateZIP(Path.Combine(root, "none.zip")));
        }
        finally
        {
            Directory.Delete(root, true);
        }
    }
}
