/*
 * Writes posted text to Пояснительное_письмо.txt in a per-request temporary folder and signs it
 * through the gost service with the certificate chosen by thumbprint. It returns the bytes of the
 * resulting .sig file as base64. A statistics event is sent before any of this.
 */
using valvinia.evrono.Interfaces.GOSTFunc;
using valvinia.mod.evrono;
using System;
using System.IO;

namespace valvinia.evrono.Classes.Services
{
    public class SignData
    {
        /// <summary>
        /// Подписание текста из сопроводительной записки и возврат подписи в base64
        /// </summary>
        public static Models.BrowserAjaxResult TextSign(object json_post_data,
            IMethod Связь_с_LORDATEC,
            string guid,
            IGOSTService gost,
            string thumbprint
            )
        {
            var d = Связь_с_LORDATEC.Должник();
            // This call runs before the try, so a failure here is not turned into an error answer
            // by this method.
            Связь_с_LORDATEC.ОтправитьСтатистику((string)d.INN, (string)d.OGRN, (string)d.SNILS, "CLICK_SIGN_AND_SEND");
            try
            {
                string jsonData = json_post_data != null ? json_post_data.ToString() : null;
                Folder.SetRootDirectory();

                string tempDir = Folder.GetOutTmpDirectory(guid.Replace("-", ""));
                string tmp = System.IO.Path.Combine(tempDir, "tmp");
                System.IO.Directory.CreateDirectory(tmp);

                string txtFile = System.IO.Path.Combine(tmp, "Пояснительное_письмо.txt");

                string sigFile = System.IO.Path.Combine(tmp, "Пояснительное_письмо.txt.sig");
                // File.WriteAllText without an encoding writes UTF-8 without BOM, the same
                // encoding SaveFilesFromModel uses for the text file.
                System.IO.File.WriteAllText(txtFile, jsonData);

                Models.JSONTextSign r = new Models.JSONTextSign();
                // With no thumbprint the answer carries ok = false, and the text file just written
                // stays on disk.
                if (string.IsNullOrEmpty(thumbprint))
                {
                    r.ok = false;
                    r.message = "Сертификат для подписи не выбран!";
                    return Ajax.AnswerSerializeOk(r, false);
                }

                try
                {
                    // The signature is read from txtFile plus ".sig". If SignFile does not leave
                    // that file, ReadAllBytes throws and the catch answers ok = false. On success
                    // the whole per-request folder, not only tmp, is deleted.
                    gost.SignFile(txtFile, thumbprint);

                    string text = Convert.ToBase64String(File.ReadAllBytes(sigFile));
                    r.подпись = text;
                    r.ok = true;
                    System.IO.Directory.Delete(tempDir, true);
                    return Ajax.AnswerSerializeOk(r, false);
                }
                catch (Exception ex)
                {
                    r.ok = false;
                    r.message = "Ошибка подписания файла: " + ex.Message;
                    // Signing errors still go out through AnswerSerializeOk with ok = false. Only
                    // errors outside the inner try reach HandleError.
                    return Ajax.AnswerSerializeOk(r, false);
                }

            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка подписания файла: " + ex.Message, ex);
            }
        }

    }
}
