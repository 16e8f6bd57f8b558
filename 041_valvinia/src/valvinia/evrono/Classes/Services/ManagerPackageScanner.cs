/*
 * Scans incoming packages under the in directory resolved by Folder; each package is a
 * subdirectory holding manifest.json. ScanForSign returns the sign requests, and ScanStats counts
 * packages per counterparty INN. Both read each manifest's type. Sign_request packages go through
 * LoadSignPackage, which checks integrity and reads sign_request.json, and then
 * MoveMisplacedToErr, which moves a package whose directory name doesn't match its ticket into the
 * error directory, so either scan can change the disk. The optional IMethod narrows results to
 * mail it reports through ЕстьИсходящаяПочта; null disables that filter.
 */
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.IO;

namespace valvinia.evrono.Classes.Services
{
    public static class ManagerPackageScanner
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(ManagerPackageScanner));
        private const string MANIFEST_FILE = "manifest.json";
        private const string REQUEST_FILE = "sign_request.json";
        /// <summary>
        /// Manifest types are compared with ordinary string equality, so case and spelling must
        /// match exactly.
        /// </summary>
        private const string TYPE_SIGN_REQUEST = "sign_request";
        private const string TYPE_REQUEST_DELIVERED = "request_delivered";
        private const string TYPE_ERROR = "error";
        private const string TYPE_ANSWER = "answer";

        /// <summary>
        /// Сканирует каталог входящих пакетов АБЭДО и возвращает пакеты, ожидающие подписания.
        /// </summary>
        public static List<SignRequestItem> ScanForSign()
        {
            var result = new List<SignRequestItem>();
            var inDir = InDirectory();
            // A null directory means InDirectory has already logged a failure. The caller gets an
            // empty list, the same as when the directory doesn't exist.
            if (inDir == null)
            {
                return result;
            }
            if (!Directory.Exists(inDir))
            {
                log.Debug($"Каталог входящих пакетов не существует: {inDir}");
                return result;
            }
            var dirs = Folder.GetAllDirectories(inDir, false);
            foreach (var dir in dirs)
            {
                var manifestPath = Path.Combine(dir, MANIFEST_FILE);
                if (!File.Exists(manifestPath))
                {
                    continue;
                }
                string guid;
                try
                {
                    // A manifest that fails to parse is logged and its package skipped, while the
                    // other packages are still scanned. Manifests of other types are skipped
                    // silently.
                    var manifest = JObject.Parse(File.ReadAllText(manifestPath));
                    if (manifest["type"]?.ToString() != TYPE_SIGN_REQUEST)
                    {
                        continue;
                    }
                    // This value becomes package_guid on the loaded item. The directory check
                    // below compares against guid_ticket read from sign_request.json, not against
                    // this value.
                    guid = manifest["guid_ticket"]?.ToString();
                }
                catch (Exception ex)
                {
                    log.Error($"Не удалось прочитать манифест пакета '{dir}'", ex);
                    continue;
                }
                var item = LoadSignPackage(dir, guid);
                if (item == null)
                {
                    continue;
                }
                // A misplaced package is dropped from the result whether or not the move
                // succeeded.
                if (MoveMisplacedToErr(dir, item))
                {
                    continue;
                }
                result.Add(item);
            }
            return result;
        }

        /// <summary>
        /// Оставляет только заявки на подпись, чьё сообщение создано в этом lordatec.
        /// </summary>
        public static List<SignRequestItem> ТолькоЭтогоПау(IMethod pau, List<SignRequestItem> items)
        {
            var result = new List<SignRequestItem>();
            // Null input yields an empty list. With a null pau every non-null item is kept,
            // because ПисьмоВЭтомПау returns true for it.
            if (items == null)
            {
                return result;
            }
            foreach (var item in items)
            {
                if (ПисьмоВЭтомПау(pau, item))
                {
                    result.Add(item);
                }
            }
            return result;
        }

        public static bool ПисьмоВЭтомПау(IMethod pau, SignRequestItem item)
        {
            // A null item never matches, even when pau is null.
            return item == null ? false : ПисьмоВЭтомПау(pau, item.guid_postcard);
        }

        private static bool ПисьмоВЭтомПау(IMethod pau, string mailId)
        {
            // The order matters: a null pau accepts anything, including a missing mail id. Only
            // when a pau is given does an empty id fail.
            if (pau == null)
            {
                return true;
            }
            if (string.IsNullOrEmpty(mailId))
            {
                return false;
            }
            return pau.ЕстьИсходящаяПочта(mailId);
        }

        /// <summary>
        /// Если каталог пакета не соответствует его guid_ticket, отклоняет пакет и переносит
        /// каталог в каталог ошибок.
        /// </summary>
        private static bool MoveMisplacedToErr(string packageDir, SignRequestItem item)
        {
            // The last path segment is compared, ignoring case, with the name
            // Folder.SignRequestPackage derives from guid_ticket. An empty guid_ticket gives null,
            // which never equals a directory name, so such a package is always treated as
            // misplaced.
            var dirGuid = Path.GetFileName(packageDir);
            var ticketGuid = string.IsNullOrEmpty(item.guid_ticket)
                ? null
                : Folder.SignRequestPackage(item.guid_ticket);
            if (string.Equals(dirGuid, ticketGuid, StringComparison.OrdinalIgnoreCase))
            {
                return false;
            }
            log.Warn($"Каталог пакета '{dirGuid}' не соответствует guid_ticket={item.guid_ticket}, ожидался '{ticketGuid}', пакет перемещён в каталог ошибок");
            try
            {
                // The package is copied and then deleted. If the copy throws, the delete is
                // skipped and the package stays where it is, so the next scan meets it again. True
                // is still returned, so the caller skips it this time.
                Folder.SafeCopyFolder(packageDir, Path.Combine(Folder.GetInErrDirectory(), dirGuid));
                Directory.Delete(packageDir, true);
            }
            catch (Exception ex)
            {
                log.Error($"Не удалось перенести пакет '{packageDir}' в каталог ошибок", ex);
            }
            return true;
        }

        /// <summary>
        /// Counters for one INN, created and incremented by Bump.
        /// </summary>
        public class Stats
        {
            public int Delivered { get; set; }
            public int Error { get; set; }
            public int Answer { get; set; }
            public int SignRequest { get; set; }
        }

        /// <summary>
        /// Счётчики входящих пакетов по контрагентам (по ИНН): доставленные письма, ошибки,
        /// ответы и запросы на подпись. Если передан список signRequests, запросы на подпись
        /// считаются по нему, а не по каталогам.
        /// </summary>
        public static Dictionary<string, Stats> ScanStats(List<SignRequestItem> signRequests = null, IMethod pau = null)
        {
            var result = new Dictionary<string, Stats>();
            var inDir = InDirectory();
            if (inDir == null || !Directory.Exists(inDir))
            {
                return result;
            }
            var dirs = Folder.GetAllDirectories(inDir, false);
            foreach (var dir in dirs)
            {
                var manifestPath = Path.Combine(dir, MANIFEST_FILE);
                if (!File.Exists(manifestPath))
                {
                    continue;
                }
                try
                {
                    var manifest = JObject.Parse(File.ReadAllText(manifestPath));
                    // Each type is counted under a different INN. Delivered and error packages use
                    // SenderINN, answers use ReceiverINN, and sign requests use the signer's
                    // inn_signer. Error manifests are matched to mail by Id rather than
                    // guid_postcard. Unknown types are ignored.
                    switch (manifest["type"]?.ToString())
                    {
                        case TYPE_REQUEST_DELIVERED:
                            if (ПисьмоВЭтомПау(pau, manifest["guid_postcard"]?.ToString()))
                            {
                                Bump(result, manifest["SenderINN"]?.ToString(), s => s.Delivered++);
                            }
                            break;
                        case TYPE_ERROR:
                            if (ПисьмоВЭтомПау(pau, manifest["Id"]?.ToString()))
                            {
                                Bump(result, manifest["SenderINN"]?.ToString(), s => s.Error++);
                            }
                            break;
                        case TYPE_ANSWER:
                            if (ПисьмоВЭтомПау(pau, manifest["guid_postcard"]?.ToString()))
                            {
                                Bump(result, manifest["ReceiverINN"]?.ToString(), s => s.Answer++);
                            }
                            break;
                        case TYPE_SIGN_REQUEST:
                            // When the caller supplies sign requests, directories of this type are
                            // neither loaded nor moved here. The list is counted after the loop
                            // instead, so each request is counted once.
                            if (signRequests != null)
                            {
                                break;
                            }
                            var signDir = dir;
                            var ticketGuid = manifest["guid_ticket"]?.ToString();
                            var item = LoadSignPackage(signDir, ticketGuid);
                            // This applies the same validation as ScanForSign, including moving a
                            // misplaced package into the error directory.
                            if (item != null && !MoveMisplacedToErr(dir, item))
                            {
                                Bump(result, item.inn_signer, s => s.SignRequest++);
                            }
                            break;
                    }
                }
                catch (Exception ex)
                {
                    log.Error($"Не удалось прочитать манифест пакета '{dir}'", ex);
                }
            }
            if (signRequests != null)
            {
                // The supplied list is counted as given; pau is not applied to it.
                foreach (var item in signRequests)
                {
                    Bump(result, item.inn_signer, s => s.SignRequest++);
                }
            }
            return result;
        }

        public static SignRequestItem LoadSignPackage(string dir, string packageGuid)
        {
            try
            {
                // This method returns null rather than throwing. A missing request file, a failed
                // integrity check, unreadable JSON or any exception is logged and yields null, so
                // callers only test for null.
                var requestPath = Path.Combine(dir, REQUEST_FILE);
                if (!File.Exists(requestPath))
                {
                    log.Error($"{REQUEST_FILE} не найден в '{dir}'");
                    return null;
                }
                // Integrity is checked before the JSON is read. Warnings are only logged, while
                // any problem rejects the package.
                var integrity = PackageIntegrity.Check(dir);
                foreach (var warning in integrity.Warnings)
                {
                    log.Warn($"Пакет '{dir}': {warning}");
                }
                if (!integrity.Ok)
                {
                    foreach (var problem in integrity.Problems)
                    {
                        log.Error($"Пакет '{dir}': {problem}");
                    }
                    return null;
                }
                var json = File.ReadAllText(requestPath);
                var item = JsonConvert.DeserializeObject<SignRequestItem>(json);
                if (item == null)
                {
                    log.Error($"Не удалось десериализовать {REQUEST_FILE} в '{dir}'");
                    return null;
                }
                item.package_guid = packageGuid;
                return item;
            }
            catch (Exception ex)
            {
                // Only the message is logged here, without the exception object.
                log.Error($"Ошибка загрузки sign_request пакета '{dir}': {ex.Message}");
                return null;
            }
        }

        private static string InDirectory()
        {
            try
            {
                // Folder's root is set, with null, before the lookup. A failure in either call is
                // logged and becomes null, which both scans treat as an empty result.
                Folder.SetRootDirectory(null);
                return Folder.GetInDirectory();
            }
            catch (Exception ex)
            {
                log.Error("Не удалось определить каталог входящих пакетов АБЭДО", ex);
                return null;
            }
        }

        private static void Bump(Dictionary<string, Stats> map, string inn, Action<Stats> bump)
        {
            // INNs are trimmed and blank ones dropped, so " 123 " and "123" share one entry and a
            // manifest without that field isn't counted. A Stats entry is created on first use.
            inn = (inn ?? "").Trim();
            if (inn.Length == 0)
            {
                return;
            }
            Stats stats;
            if (!map.TryGetValue(inn, out stats))
            {
                map[inn] = stats = new Stats();
            }
            bump(stats);
        }
    }
}
