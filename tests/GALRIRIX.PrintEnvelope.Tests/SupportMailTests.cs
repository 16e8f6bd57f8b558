using System;
using System.IO;
using System.Text.RegularExpressions;
using Xunit;

namespace GALRIRIX.PrintEnvelope.Tests
{
    /// <summary>
    /// The mail to support that a test print leaves beside the log archive. The preview fills it in
    /// behind a Shift+Ctrl check (user32's GetKeyState, which Mono lacks), so the steps below are
    /// the preview's own: the same template lookup, the same marks in the same order.
    /// </summary>
    public class SupportMailTests
    {
        [Fact]
        public void SupportMailCarriesTheLogArchiveAsAnAttachment()
        {
            string dir = Path.Combine(Path.GetTempPath(), "pe-mail-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            try
            {
                string log = Path.Combine(dir, "PrintEnvelope.log.txt");
                File.WriteAllText(log, "печать");
                string zipFilename = Path.Combine(dir, "PrintEnvelopeLog.zip");
                ConstrUtils.CompressFiles(zipFilename, new[] { log });

                Type type = typeof(FormPrintPreview);
                string mail;
                using (var reader = new StreamReader(type.Assembly.GetManifestResourceStream(type, "MailTemplate.txt")))
                    mail = reader.ReadToEnd();
                mail = mail.Replace("$to", @"support@mailbox.example");
                mail = mail.Replace("$subject", "Печать конвертов!");
                mail = mail.Replace("$date", DateTime.Now.ToString());
                mail = mail.Replace("$text", "Лог файл программы Печать конвертов!");
                mail = mail.Replace("$html", @"<h1>Лог файл программы Печать конвертов!</h1>");
                byte[] zip = File.ReadAllBytes(zipFilename);
                mail = mail.Replace("$filecontent", Convert.ToBase64String(zip));
                mail = mail.Replace("$file", Path.GetFileName(zipFilename));

                Assert.DoesNotContain("$", mail);
                Assert.Matches(@"(?m)^To: support@mailbox\.example\r?$", mail);
                Assert.Matches(@"(?m)^Subject: Печать конвертов!\r?$", mail);
                string boundary = Regex.Match(mail, @"multipart/mixed; boundary=""([^""]+)""").Groups[1].Value;
                Assert.NotEmpty(boundary);
                Match attachment = Regex.Match(mail, @"filename=""PrintEnvelopeLog\.zip""\r?\n\r?\n(\S+)\r?\n--" + Regex.Escape(boundary) + "--");
                Assert.Equal(zip, Convert.FromBase64String(attachment.Groups[1].Value));
                Assert.Contains("Content-Type: text/plain", mail);
                Assert.Contains("<h1>Лог файл программы Печать конвертов!</h1>", mail);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
