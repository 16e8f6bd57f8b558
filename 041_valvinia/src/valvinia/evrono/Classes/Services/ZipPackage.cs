/*
 * Builds, checks and registers signed outgoing packages. CreateZipPackage normalizes the cover
 * letter identifiers and checks the browser's cover letter XML against the cover letter object and
 * EFRSB data. It then writes the package files to tmp under the out-tmp directory, zips them into
 * zip, signs the zip with the given thumbprint and adds a manifest there. CommitPackage runs
 * afterwards with the same guid: it copies tmp to the Связь_с_LORDATEC outgoing mail folder, moves
 * zip to the out directory and registers the outgoing mail.
 */
using jalrotra;
using jalrotra.ext;
using evrono.Classes.Helpers;
using valvinia.evrono.Classes.Helpers;
using valvinia.evrono.Interfaces.GOSTFunc;
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Xml.Linq;

namespace valvinia.evrono.Classes.Services
{
    public class ZipPackage
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ZipPackage));

        private static string IdentifierOrNull(string value)
        {
            // A blank value, or "0" after trimming, means no identifier and becomes null. Any
            // other value is returned untrimmed: " 0 " gives null, while "15" stays "15".
            return string.IsNullOrWhiteSpace(value) || value.Trim() == "0" ? null : value;
        }

        public static async Task<BrowserAjaxResult> CreateZipPackage(object json_post_data, string guid, IMethod Связь_с_LORDATEC, ABRDCoverletter coverletter, EfrsbData efrsb, IGOSTService gost, string thumbprint)
        {
            // Nothing below is awaited, so all of the work runs synchronously on the calling
            // thread.
            await Task.CompletedTask;
            if (string.IsNullOrWhiteSpace(guid))
            {
                return Ajax.HandleError("Invalid GUID provided", null);
            }
            Folder.SetRootDirectory(null);
            // Folder directories are keyed by the guid without dashes, and CommitPackage derives
            // the same key.
            string packageGuid = guid.Replace("-", "");
            string outTmpDirectory = Folder.GetOutTmpDirectory(packageGuid);
            string outErrDirectory = Folder.GetOutErrDirectory(packageGuid);
            string manifest = "";
            string sigBase64 = "";
            long fileSize = 0;
            string coverletter_xml = "";
            EVRONOPackage model;
            string json_data = json_post_data?.ToString();
            if (string.IsNullOrWhiteSpace(json_data))
            {
                return Ajax.HandleError("Ошибка создания пакета", null);
            }
            try
            {
                model = JsonConvert.DeserializeObject<EVRONOPackage>(json_data);
                // Identifiers are normalized on the cover letter object before it is serialized to
                // XML. That way coverletter_xml, the manifest and CheckPackage all see null for
                // blank or "0", and lower-case GUIDs.
                var debtorModel = coverletter?.Procedure?.Debtor;
                if (debtorModel != null)
                {
                    debtorModel.BankruptId = IdentifierOrNull(debtorModel.BankruptId);
                    debtorModel.BankruptGuid = IdentifierOrNull(debtorModel.BankruptGuid)?.ToLowerInvariant();
                }
                if (coverletter?.Procedure?.Procedure != null)
                {
                    coverletter.Procedure.Procedure.EfrsbMessageGuid = IdentifierOrNull(coverletter.Procedure.Procedure.EfrsbMessageGuid)?.ToLowerInvariant();
                }
                coverletter_xml = XmlHelper.SerializeToXmlString(coverletter);
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка обработки пакетов данных", ex);
            }
            // The check runs before any directory is created, so a rejected package leaves nothing
            // on disk. A rejection is returned as a normal answer with result=false rather than as
            // an error.
            var problem = CheckPackage(model, coverletter, efrsb);
            if (problem != null)
            {
                log.Warn($"Пакет {guid} не прошёл проверку перед подписанием: {problem}");
                return Ajax.AnswerSerializeOk(new { result = false, text = "Пакет не прошёл проверку, подписание отменено." }, false);
            }
            try
            {
                string packageDataDirectory = Path.Combine(outTmpDirectory, "tmp");
                string packageZipDirectory = Path.Combine(outTmpDirectory, "zip");
                string zip = packageGuid + ".zip";
                string manifestname = "manifest.json";
                string serviceName = packageGuid + ".service.json";
                string zipsign = zip + ".sig";
                string zipPath = Path.Combine(packageZipDirectory, zip);
                string zipsignPath = Path.Combine(packageZipDirectory, zipsign);
                string servicePath = Path.Combine(packageZipDirectory, serviceName);
                string manifestPath = Path.Combine(packageZipDirectory, manifestname);
                Directory.CreateDirectory(packageDataDirectory);
                Directory.CreateDirectory(packageZipDirectory);
                // Only tmp is zipped, so the signature and manifest written into zip stay outside
                // the archive.
                FileUtils.SaveFilesFromModel(model, packageDataDirectory);
                ZipHelper.CreateZipFromDirectory(packageDataDirectory, zipPath);
                EVRONODebtor debtor = Связь_с_LORDATEC.Должник();
                Связь_с_LORDATEC.ОтправитьСтатистику(debtor.INN, debtor.OGRN, debtor.SNILS, "SIGN_BY_DSM_UTIL");
                try
                {
                    // Success is judged by the presence of the .sig file beside the zip, not by
                    // the call itself. An exception while that file exists is ignored and the
                    // build continues. A missing signature deletes the whole out-tmp folder and
                    // returns result=false.
                    gost.SignFile(zipPath, thumbprint);
                    if (!File.Exists(zipsignPath))
                    {
                        Directory.Delete(outTmpDirectory, true);
                        return Ajax.AnswerSerializeOk(new { result = false, text = "Ошибка подписания пакета!" }, false);
                    }
                }
                catch (Exception ex)
                {
                    if (!File.Exists(zipsignPath))
                    {
                        Directory.Delete(outTmpDirectory, true);
                        return Ajax.AnswerSerializeOk(new { result = false, text = "Ошибка подписания пакета: " + ex.Message }, false);
                    }
                }
                var manifestFiles = new System.Collections.Generic.List<ExchangeManifestFile>();
                // This lists every file in zip at this point, normally the zip and its signature.
                // The manifest is written afterwards, so it isn't listed.
                foreach (string file in Directory.GetFiles(packageZipDirectory))
                {
                    manifestFiles.Add(new ExchangeManifestFile
                    {
                        Name = Path.GetFileName(file),
                        sha256 = crypto.hash_sha256(file)
                    });
                }
                // Coverletter and its Sender, Receiver and Procedure parts must be present here.
                // Any exception in this try copies the out-tmp folder to out-err, deletes it and
                // returns an error.
                var content = new ExchangeManifest
                {
                    DateTimeCreate = DateTime.Now,
                    Id = coverletter.Id,
                    Coverletter = coverletter_xml,
                    SenderINN = coverletter.Sender.INN,
                    ReceiverINN = coverletter.Receiver.INN,
                    ReceiverTest = coverletter.Receiver.Test,
                    DebtorINN = coverletter.Procedure.Debtor.INN,
                    BankruptId = coverletter.Procedure.Debtor.BankruptId,
                    EFRSB = coverletter.Procedure.Procedure.MessageNumber,
                    CaseNumber = coverletter.Procedure.Procedure.CaseNumber,
                    Thumbprint = thumbprint,
                    Files = manifestFiles.ToArray()
                };
                manifest = JsonConvert.SerializeObject(content, Formatting.Indented);
                File.WriteAllText(manifestPath, manifest);
                fileSize = new FileInfo(zipPath).Length;
                sigBase64 = Convert.ToBase64String(File.ReadAllBytes(zipsignPath));
            }
            catch (Exception ex)
            {
                Folder.SafeCopyFolder(outTmpDirectory, outErrDirectory);
                Directory.Delete(outTmpDirectory, true);
                return Ajax.HandleError("Ошибка подписания пакета: " + ex.Message, ex);
            }
            // On success the out-tmp folder stays in place for CommitPackage. The browser receives
            // the base64 signature, the manifest text and the zip size in bytes.
            return Ajax.AnswerSerializeOk(new { result = true, text = "", sig = sigBase64, manifest = manifest, size = fileSize }, false);
        }

        /// <summary>
        /// Проверка пакета перед подписанием.
        /// Возвращает причину отказа или null, если всё в порядке.
        /// </summary>
        private static string CheckPackage(EVRONOPackage model, ABRDCoverletter coverletter, EfrsbData efrsb)
        {
            // Each early check returns its reason at once. The requisite comparisons at the end
            // are all evaluated and joined with "; ".
            if (efrsb == null)
            {
                return "данные ЕФРСБ не получены";
            }
            if (string.IsNullOrWhiteSpace(model?.coverletter_xml?.text))
            {
                return "нет xml записки";
            }
            XElement root;
            try
            {
                root = XDocument.Parse(model.coverletter_xml.text).Root;
            }
            catch (Exception ex)
            {
                return "xml записки не разобран: " + ex.Message;
            }
            var sender = root.Element("отправитель");
            var receiver = root.Element("получатель");
            var letter = root.Element("в_рамках_процедуры_ЗОБ");
            var debtor = letter?.Element("должник");
            var procedure = letter?.Element("процедура");
            // Внутренние id не должны попасть в записку.
            foreach (var element in new[] { sender, receiver, debtor, letter?.Element("ау") })
            {
                if (element?.Attribute("id") != null)
                {
                    return $"внутренний id в элементе {element.Name}";
                }
            }
            // Unlike the id check, this scans the root and every descendant. Matching by local
            // name means a namespace cannot hide the attribute.
            var internalAttr = root.DescendantsAndSelf().Attributes()
                .FirstOrDefault(a => a.Name.LocalName == "id_debtor" || a.Name.LocalName == "id_abonent");
            if (internalAttr != null)
            {
                return $"внутренний {internalAttr.Name} в элементе {internalAttr.Parent.Name}";
            }
            // Реквизиты записки должны совпадать с конвертом и данными ЕФРСБ.
            var diffs = new[]
            {
                Diff("ИНН отправителя", Attr(sender, "ИНН"), coverletter?.Sender?.INN, efrsb.SenderINN),
                Diff("ИНН получателя", Attr(receiver, "ИНН"), coverletter?.Receiver?.INN),
                Diff("ИНН должника", Attr(debtor, "ИНН"), coverletter?.Procedure?.Debtor?.INN, efrsb.DebtorINN),
                Diff("номер дела", Attr(procedure, "номер_дела"), coverletter?.Procedure?.Procedure?.CaseNumber, efrsb.CaseNumber),
                Diff("номер сообщения ЕФРСБ", Attr(procedure, "номер_сообщения_в_ефрсб"), coverletter?.Procedure?.Procedure?.MessageNumber, efrsb.MessageNumber),
                Diff("BankruptId", Attr(debtor, "bankruptId"), coverletter?.Procedure?.Debtor?.BankruptId, efrsb.BankruptId),
                Diff("bankruptGuid", Attr(debtor, "bankruptGuid"), coverletter?.Procedure?.Debtor?.BankruptGuid, efrsb.BankruptGuid),
                Diff("efrsbMessageGuid", Attr(procedure, "efrsbMessageGuid"), coverletter?.Procedure?.Procedure?.EfrsbMessageGuid, efrsb.EfrsbMessageGuid)
            };
            var problems = string.Join("; ", diffs.Where(d => d != null));
            // An empty join means every comparison matched.
            return problems == "" ? (string)null : problems;
        }

        private static string Attr(XElement e, string name)
        {
            return e?.Attribute(name)?.Value;
        }

        private static string Diff(string name, string xml, string cover, string efrsb = null)
        {
            // Values are trimmed and null counts as empty, but the comparison is case-sensitive,
            // so xml "ABC" against cover "abc" is reported. A null efrsb skips the third
            // comparison, including when the EFRSB field itself is null. For example, xml "123 ",
            // cover "123" and efrsb null match. With efrsb "124" the message shows xml '123 '
            // конверт '123' ЕФРСБ '124', giving the raw values.
            var a = (xml ?? "").Trim();
            var matches = a == (cover ?? "").Trim()
                && (efrsb == null || a == (efrsb ?? "").Trim());
            return matches ? (string)null : $"{name} xml '{xml}' конверт '{cover}'" + (efrsb == null ? "" : $" ЕФРСБ '{efrsb}'");
        }

        /// <summary>
        /// Регистрирует отправление: копирует данные пакета в каталог исходящей почты LORDATEC,
        /// переносит подписанный пакет в исходящий каталог и добавляет запись об исходящей почте.
        /// </summary>
        public static BrowserAjaxResult CommitPackage(string guid, IMethod Связь_с_LORDATEC, ABRDCoverletter coverletter)
        {
            if (string.IsNullOrWhiteSpace(guid))
            {
                return Ajax.HandleError("Invalid GUID provided", null);
            }
            try
            {
                Folder.SetRootDirectory(null);
                string packageGuid = guid.Replace("-", "");
                // This is the out-tmp folder CreateZipPackage filled, keyed by the dashless guid.
                // The mail folder below uses guid exactly as given.
                string outDirectory = Folder.GetOutTmpDirectory(packageGuid);
                string packageDataDirectory = Path.Combine(outDirectory, "tmp");
                string packageZipDirectory = Path.Combine(outDirectory, "zip");
                string outForAnswerDirectory = Folder.GetOutDirectory(packageGuid);
                string outTmpEvronoDirectory = Utils.NormalizePath(Path.Combine(Связь_с_LORDATEC.ИсходящаяПочтаКаталог(), guid));
                // The zip folder exists only between a successful CreateZipPackage and this call's
                // move, so a repeated commit stops here.
                if (!Directory.Exists(packageZipDirectory))
                {
                    return Ajax.HandleError("Пакет не сформирован или уже обработан", null);
                }
                // Data is copied before the zip folder is moved and before the mail record is
                // added. The record uses coverletter.Id, the same Id written into the manifest.
                Folder.SafeCopyFolder(packageDataDirectory, outTmpEvronoDirectory);
                Folder.SafeMoveFolder(packageZipDirectory, outForAnswerDirectory);
                // A non-empty Receiver.Test appends " тест" to the receiver name.
                string letterName = string.IsNullOrEmpty(coverletter.Receiver.Test)
                    ? coverletter.Receiver.Name
                    : coverletter.Receiver.Name + " тест";
                Связь_с_LORDATEC.ДобавитьИсходящуюПочту(coverletter.Id, letterName);
                try
                {
                    // A failed delete is only logged, because the package is already registered by
                    // now.
                    Directory.Delete(outDirectory, true);
                }
                catch (Exception ex)
                {
                    log.Warn($"Не удалён каталог {outDirectory} после регистрации отправления {guid}", ex);
                }
                return Ajax.AnswerSerializeOk(new { result = true }, false);
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка регистрации отправления", ex);
            }
        }
    }
}
