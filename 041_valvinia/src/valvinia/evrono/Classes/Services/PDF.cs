/*
 * Turns posted text into a PDF and returns it as a data URI together with its size and a hash from
 * the gost service's GOSTHashBytes_2012_256. The temporary PDF file is deleted once it has been
 * read.
 */
using valvinia.evrono.Interfaces.GOSTFunc;
using valvinia.mod.evrono;
using System;
using System.IO;

namespace valvinia.evrono.Classes.Services
{
    public class PDF
    {

        public static Models.BrowserAjaxResult TextPDF(object json_post_data,
            IMethod Связь_с_LORDATEC,
            string guid,
            IGOSTService gost
            )
        {
            string jsonData = json_post_data != null ? json_post_data.ToString() : null;

            var r = new Models.JSONTextPDF();
            // The temporary PDF goes to <root>\abo_dr\<guid without dashes>\tmp under a random
            // name, and the tmp folder itself is left in place.
            Classes.Folder.SetRootDirectory();
            string tmp = Path.Combine(Classes.Folder.GetOutTmpDirectory(guid.Replace("-", "")), "tmp");
            Directory.CreateDirectory(tmp);
            string pdfTmpFilePath = Path.Combine(tmp, Guid.NewGuid().ToString() + ".pdf");

            string FontPath = Environment.GetFolderPath(Environment.SpecialFolder.Fonts);
            try
            {
                Classes.PDFHelper.CreatePdfFromString(jsonData, pdfTmpFilePath, Path.Combine(FontPath, "cour.ttf"), 10);
            }
            catch
            {
                // Null or empty text makes CreatePdfFromTextToBytes throw, so it ends here as a
                // 400 error like any font or write failure.
                return Ajax.AnswerError("Ошибка создания pdf", 400);
            }
            // Предопределяем обязательное поле
            string base64content = "";
            // If the file is missing, size stays 0, the hash stays empty and content is just the
            // prefix.
            r.размер = (long)0;

            var gostHashBytes = "";
            if (File.Exists(pdfTmpFilePath))
            {
                byte[] bytes = File.ReadAllBytes(pdfTmpFilePath);

                base64content = Convert.ToBase64String(bytes);
                FileInfo fileInfo = new FileInfo(pdfTmpFilePath);
                r.размер = fileInfo.Length;
                gostHashBytes = gost.GOSTHashBytes_2012_256(bytes);
                File.Delete(pdfTmpFilePath);
            }

            r.контрольная_сумма_ГОСТ = gostHashBytes;
            // SaveFilesFromModel strips exactly this prefix before decoding.
            r.content = "data:application/pdf;base64," + base64content;
            return Ajax.AnswerSerializeOk(r, false);

        }
    }
}
