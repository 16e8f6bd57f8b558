using evrono.Models.JSON;
using Newtonsoft.Json;
using System;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Text;
using valvinia.evrono.Models;

namespace valvinia.evrono.Classes.Helpers
{
    /// <summary>
    /// The receipt (ticket) of a sign-request package: its sign_request.json, read from the package
    /// folder in the incoming folder or, once signed, in the processed one. Page parameters:
    /// guid_ticket; variant "h" (human-readable body, the default) or "m" (machine-readable);
    /// code_tside (the side whose signature is asked, else the first).
    /// </summary>
    public static class Ticket
    {
        private const string REQUEST_FILE = "sign_request.json";

        private static string PackageFile(string guid_ticket)
        {
            foreach (var dir in new[] { Folder.GetInDirectory(), Folder.GetInDoneDirectory() })
            {
                var path = Path.Combine(dir, Folder.SignRequestPackage(guid_ticket), REQUEST_FILE);
                if (File.Exists(path))
                    return path;
            }
            throw new FileNotFoundException("Не найден пакет квитанции " + guid_ticket);
        }

        public static SignRequestJson TicketRead(string guid_ticket)
        {
            return JsonConvert.DeserializeObject<SignRequestJson>(File.ReadAllText(PackageFile(guid_ticket)));
        }

        public static string LoadTicketFromPackage(NameValueCollection queryParams)
        {
            return File.ReadAllText(PackageFile(queryParams["guid_ticket"]));
        }

        public static BrowserAjaxResult TextFromPackage(NameValueCollection queryParams)
        {
            var ticket = TicketRead(queryParams["guid_ticket"]);
            var body = queryParams["variant"] == "m" ? ticket.BodyM : ticket.BodyH;
            return Ajax.AnswerOk(Encoding.UTF8.GetString(Convert.FromBase64String(body ?? "")), "text/plain");
        }

        public static BrowserAjaxResult SignatureFromPackage(NameValueCollection queryParams)
        {
            var signature = Signature(queryParams);
            return signature == null
                ? Ajax.AnswerError("Подпись квитанции не найдена")
                : Ajax.AnswerFile(signature.Body, "application/pkcs7-signature", queryParams["guid_ticket"] + ".sig");
        }

        /// <summary>
        /// Who signed the ticket and when, read from the signature.
        /// </summary>
        public static BrowserAjaxResult CertificateFromPackage(NameValueCollection queryParams)
        {
            var signature = Signature(queryParams);
            if (signature == null)
                return Ajax.AnswerError("Подпись квитанции не найдена");
            jalrotra.ext.crypto.получить_время_и_подписанта(Convert.FromBase64String(signature.Body), out DateTime time, out string signer);
            return Ajax.AnswerSerializeOk(new { подписант = signer, подписано = time.ToString("dd.MM.yyyy HH:mm:ss"), сторона = signature.Side });
        }

        private static PackageSignature Signature(NameValueCollection queryParams)
        {
            var ticket = TicketRead(queryParams["guid_ticket"]);
            var signatures = queryParams["variant"] == "m" ? ticket.SignaturesM : ticket.SignaturesH;
            return signatures?.FirstOrDefault(s => s.CodeTside == queryParams["code_tside"]) ?? signatures?.FirstOrDefault();
        }
    }
}
