/*
 * Serves the jqGrid Ajax endpoints for documents awaiting signature and signs a selected request.
 * ToSignGrid filters the queue, first by the grid's filter rules and then by signer INN. It then
 * pages the result and serializes it in the jqGrid page/total/records/rows shape. ToManagersGrid
 * builds per-INN package statistics, keeps managers that have any incoming activity, and pages
 * them the same way through the shared ParseInt and CalcTotalPages. SignItem reads the ticket and
 * rejects a certificate whose INN differs from the signer's. It then signs the header and message
 * bodies through temporary files, writes the response, moves the package to the done directory and
 * marks a receipt in outgoing mail. Only the failure of the steps up to and including the response
 * write makes SignItem report an error.
 */
using jalrotra.ext;
using valvinia.evrono.Classes.GOSTFunc;
using valvinia.evrono.Classes.Helpers;
using valvinia.evrono.Interfaces.GOSTFunc;
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Linq;
using Ticket = valvinia.evrono.Classes.Helpers.Ticket;


namespace valvinia.evrono.Classes.Services
{
    /// <summary>Бэкенд грида «Документы к подписанию». Совместим с jqGrid (формат ответа как у существующих гридов).</summary>
    public static partial class SignRequestAjax
    {
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(SignRequestAjax));

        /// <summary>
        /// The ru-RU culture is the second parsing attempt in FormatDate, after the invariant
        /// culture.
        /// </summary>
        private static readonly System.Globalization.CultureInfo Ru = new System.Globalization.CultureInfo("ru-RU");

        /// <summary>
        /// Also a value in the TTypeOptions list; only items with this document name are marked in
        /// outgoing mail.
        /// </summary>
        private const string DOC_RECEIPT = "Квитанция о получении";

        /// <summary>
        /// Данные грида «Документы к подписанию»: из очереди, с фильтрацией (ИНН + правила кнопки «Отбор») и серверной пагинацией.
        /// </summary>
        public static BrowserAjaxResult ToSignGrid(List<SignRequestItem> queue, NameValueCollection queryParams)
        {
            // A null queue gives an empty grid: records 0, total 1, page as requested.
            if (queue == null) queue = new List<SignRequestItem>();

            // Missing or non-numeric parameters fall back to page 1 with 10 rows.
            int page = ParseInt(queryParams["page"], 1);
            int rowsOnPage = ParseInt(queryParams["rows"], 10);
            string filterInn = queryParams["inn"] ?? "";

            IEnumerable<SignRequestItem> q = queue;
            // Each rule adds another Where, so all rules must match (logical AND).
            foreach (JToken rule in GetFilterRules(queryParams))
            {
                Func<SignRequestItem, string> get = FieldValue((string)rule["field"]);
                string op = (string)rule["op"];
                string data = ((string)rule["data"] ?? "").Trim();
                // Rules for unknown fields, or with blank data, are skipped; the "All documents"
                // option sends an empty value and so applies no filter.
                if (get == null || data.Length == 0) continue;
                // Each lambda captures that iteration's own get, op and data, so the deferred
                // Where calls do not share the last rule's values.
                q = q.Where(x => MatchFilter(get(x), op, data));
            }
            // Exact, case-sensitive match; a null inn_signer compares as "", so it never matches a
            // non-empty INN.
            if (!string.IsNullOrEmpty(filterInn))
                q = q.Where(x => (x.inn_signer ?? "") == filterInn);

            var list = q.ToList();
            int totalCount = list.Count;
            // Example: 23 items with 10 rows give 3 pages; a request for page 5 is clamped to 3,
            // so startIdx is 20 and the last 3 items are returned.
            int totalPages = CalcTotalPages(totalCount, rowsOnPage);
            if (page > totalPages && totalPages > 0) page = totalPages;
            // With rows <= 0 the whole filtered list is returned and total is 1.
            int startIdx = rowsOnPage > 0 ? (page - 1) * rowsOnPage : 0;
            var pageItems = rowsOnPage > 0 ? list.Skip(startIdx).Take(rowsOnPage).ToList() : list;

            // The property names here are the field names that FieldValue accepts, so a filter on
            // a column reads the same value the grid shows.
            var rows = pageItems.Select((item, idx) => new
            {
                id = item.id_request.ToString(),
                item.guid_postcard,
                документ = item.document ?? "",
                дата = FormatDate(item.date),
                корреспондент = item.correspondent ?? "",
                должник = item.debtor ?? "",
                item.guid_ticket
            });

            // page is the clamped value, so the grid is told which page it actually received.
            var response = new
            {
                page,
                total = totalPages,
                records = totalCount,
                rows
            };
            return Ajax.AnswerOk(Newtonsoft.Json.JsonConvert.SerializeObject(response), "application/json");
        }

        /// <summary>Поле строки грида «Документы к подписанию» по имени, которое шлёт jqGrid.</summary>
        private static Func<SignRequestItem, string> FieldValue(string field)
        {
            switch (field)
            {
                case "документ": return x => x.document;
                // Dates are filtered on their formatted text, so user input is matched against the
                // "dd.MM.yyyy HH:mm" form shown in the grid.
                case "дата": return x => FormatDate(x.date);
                case "корреспондент": return x => x.correspondent;
                case "должник": return x => x.debtor;
                default: return null;
            }
        }

        /// <summary>Сравнение строк по оператору (eq — равно, cn — содержит, всё остальное — начинается с).</summary>
        private static bool MatchFilter(string value, string op, string data)
        {
            // null is treated as "", so a null field matches only "cn" or a prefix check with
            // empty data, which never reaches here.
            value = value ?? "";
            switch (op)
            {
                case "eq": return string.Equals(value, data, StringComparison.OrdinalIgnoreCase);
                case "cn": return value.IndexOf(data, StringComparison.OrdinalIgnoreCase) >= 0;
                // Any operator other than eq and cn, including a null one, is treated as "starts
                // with".
                default: return value.StartsWith(data, StringComparison.OrdinalIgnoreCase);
            }
        }

        /// <summary>
        /// Сверяет ИНН адресата из пакета запроса с сертификатом, которым подписывают — документ подписывают только тем сертификатом, чей ИНН прописан в пакете.
        /// Возвращает текст ошибки, если подписать нельзя; null — проверка пройдена.
        /// </summary>
        private static string CheckSignerInn(string innSigner, string thumbprint)
        {
            // Trimming means surrounding spaces in the ticket do not cause a mismatch.
            innSigner = (innSigner ?? "").Trim();
            if (string.IsNullOrEmpty(innSigner))
            {
                log.Error($"В запросе на подпись не указан ИНН подписанта, подписание сертификатом {thumbprint} отклонено.");
                return "В запросе на подпись не указан ИНН арбитражного управляющего, подписать документ нельзя.";
            }

            string innCert = (jalrotra.ext.certificates.GetInnByThumbprint(thumbprint) ?? "").Trim();
            // A certificate INN that is empty, or is the single dash "—", is treated as having no
            // INN.
            if (string.IsNullOrEmpty(innCert) || "—" == innCert)
            {
                log.Error($"В сертификате {thumbprint} нет ИНН, подписание документа для ИНН {innSigner} отклонено.");
                return "В выбранном сертификате не указан ИНН, подписать им нельзя.";
            }

            // Ordinal, case-sensitive comparison of the two trimmed values.
            if (innSigner != innCert)
            {
                log.Error($"Документ адресован ИНН {innSigner}, а сертификат {thumbprint} принадлежит ИНН {innCert}. Подписание отклонено.");
                return $"Документ адресован арбитражному управляющему с ИНН {innSigner}, а выбранный сертификат принадлежит ИНН {innCert}. Подписать чужим сертификатом нельзя.";
            }

            return null;
        }

        /// <summary>Переносит обработанный пакет запроса из каталога входящих в обработанные. Ошибки не пробрасываются — документ уже подписан.</summary>
        private static void MovePackageToDone(string srcDir, string guid_ticket)
        {
            try
            {
                if (!Directory.Exists(srcDir)) return;
                // The destination keeps the package's own folder name under the done directory.
                string destDir = Path.Combine(Folder.GetInDoneDirectory(), Path.GetFileName(srcDir));
                Folder.SafeCopyFolder(srcDir, destDir);
                // Deletion follows the copy, so if the copy throws the source folder stays in the
                // incoming directory.
                Directory.Delete(srcDir, recursive: true);
            }
            catch (Exception ex)
            {
                log.Error($"Не удалось перенести пакет '{srcDir}' в каталог обработанных, guid_ticket={guid_ticket}", ex);
            }
        }

        /// <summary>К квитанции в исходящей почте добавляем подтверждение, что запрос подписан. Отсутствие записи не мешает подписанию.</summary>
        private static void ОтметитьКвитанциюВИсходящейПочте(IMethod Связь_с_LORDATEC, SignRequestItem item)
        {
            // Only items whose document is exactly the receipt name and that have a postcard guid
            // are marked, and only when a connection is passed.
            if (Связь_с_LORDATEC == null || string.IsNullOrEmpty(item.guid_postcard) || DOC_RECEIPT != item.document) return;

            try
            {
                // A missing outgoing record is logged as a warning and skipped rather than treated
                // as an error.
                if (!Связь_с_LORDATEC.ЕстьИсходящаяПочта(item.guid_postcard))
                {
                    log.Warn($"Исходящая почта {item.guid_postcard} не найдена, '{item.document}' не отмечена");
                    return;
                }

                Связь_с_LORDATEC.ОтметитьУведомление(item.guid_postcard, DOC_RECEIPT, 0);
            }
            catch (Exception e)
            {
                log.Error($"Не удалось отметить '{item.document}' в исходящей почте {item.guid_postcard}", e);
            }
        }

        /// <summary>Подписывает выбранную строку с выбранным сертификатом (sig_h/sig_m) и пишет ответ в исходящие.</summary>
        public static BrowserAjaxResult SignItem(
            NameValueCollection queryParams,
            string thumbprint,
            IMethod Связь_с_LORDATEC = null)
        {
            // Rejections return a normal answer with state = false; only exceptions go through
            // HandleError.
            if (string.IsNullOrEmpty(thumbprint))
                return Ajax.AnswerSerializeOk(new { state = false, message = "Сертификат для подписи не выбран!" }, false);

            string guid_ticket = queryParams["guid_ticket"];

            try
            {
                var json = Ticket.TicketRead(guid_ticket);

                // The INN check runs before any signing, so a mismatched certificate produces no
                // signature and no response file.
                string innError = CheckSignerInn(json.InnSigner, thumbprint);
                if (innError != null)
                    return Ajax.AnswerSerializeOk(new { state = false, message = innError }, false);

                IGOSTService gost = new GOSTService();
                // An empty body gives an empty signature; a body that is not valid base64 throws
                // and ends in the catch below.
                var item = new SignRequestItem
                {
                    id_request = json.IdRequest,
                    id_trbody_h = json.IdTrbodyH,
                    id_trbody_m = json.IdTrbodyM,
                    guid_ticket = json.GuidTicket,
                    guid_postcard = json.GuidPostcard,
                    code_tside = json.CodeTside,
                    document = json.Document,
                    correspondent = json.Correspondent,
                    debtor = json.Debtor,
                    date = json.Date,
                    thumbprint = thumbprint,
                    TimeSignature = DateTime.Now.ToString("o"),
                    sig_h = string.IsNullOrEmpty(json.BodyH) ? "" : SignBytes(Convert.FromBase64String(json.BodyH), gost, thumbprint),
                    sig_m = string.IsNullOrEmpty(json.BodyM) ? "" : SignBytes(Convert.FromBase64String(json.BodyM), gost, thumbprint),
                };

                // The response is written before the package is moved and the receipt is marked;
                // those two steps swallow their own errors, so once Write succeeds the call
                // reports success.
                SignResponseWriter.Write(item);
                // The package folder is found again from guid_ticket under the incoming directory.
                MovePackageToDone(Path.Combine(Folder.GetInDirectory(), Folder.SignRequestPackage(guid_ticket)), guid_ticket);
                ОтметитьКвитанциюВИсходящейПочте(Связь_с_LORDATEC, item);

                log.Debug($"Подписан guid_ticket={guid_ticket}, корреспондент={item.correspondent}");
                return Ajax.AnswerOk("{\"ok\":true}", "application/json");
            }
            catch (Exception ex)
            {
                log.Error($"Ошибка подписания guid_ticket={guid_ticket}", ex);
                return Ajax.HandleError("Ошибка подписания: " + ex.Message, null);
            }
        }

        /// <summary>Подписывает байты во временном файле и возвращает base64 отделённой подписи.</summary>
        private static string SignBytes(byte[] data, IGOSTService gost, string thumbprint)
        {
            // A fresh GUID name gives each call its own temporary files, so concurrent signings do
            // not collide.
            string tmp = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tmp");
            string tmpSig = tmp + ".sig";
            try
            {
                File.WriteAllBytes(tmp, data);
                gost.SignFile(tmp, thumbprint); // создаёт tmp + ".sig"
                // The signature is read from the file that SignFile created next to the data file.
                return Convert.ToBase64String(File.ReadAllBytes(tmpSig));
            }
            finally
            {
                // Cleanup errors are ignored, so they cannot hide the returned signature or an
                // earlier exception.
                try { if (File.Exists(tmp)) File.Delete(tmp); } catch { }
                try { if (File.Exists(tmpSig)) File.Delete(tmpSig); } catch { }
            }
        }

        #region Форм-фактор грида «Пакеты входящего документооборота»

        /// <summary>
        /// Данные грида «Пакеты входящего документооборота»: список АУ со сводкой состояний входящих пакетов и серверной пагинацией.
        /// Показываем только тех, у кого есть хотя бы один входящий документ — остальных грид не содержит.
        /// </summary>
        public static BrowserAjaxResult ToManagersGrid(List<ManagerSignInfo> managers, NameValueCollection queryParams, IMethod pau = null)
        {
            if (managers == null) managers = new List<ManagerSignInfo>();

            // Что лежит в каталоге входящих пакетов АУ — слоты интерфейса у каждого из них свои.
            var incoming = pau == null
                ? null
                : ManagerPackageScanner.ТолькоЭтогоПау(pau, ManagerPackageScanner.ScanForSign());
            // Without pau, incoming stays null and is passed to ScanStats as it is.
            var statsByInn = ManagerPackageScanner.ScanStats(incoming, pau);

            // Пакет по адресату есть, а подходящего управляющего — нет; см. ScanStats.
            foreach (var pair in statsByInn)
            {
                // INNs that have packages but no matching manager are only logged; they get no
                // grid row.
                if (!managers.Any(m => m.inn == pair.Key))
                {
                    log.Warn($"Входящие пакеты для ИНН '{pair.Key}' " +
                             $"(подпись:{pair.Value.SignRequest}, уведомления:{pair.Value.Delivered}, " +
                             $"ошибки:{pair.Value.Error}, ответы:{pair.Value.Answer}), " +
                             "среди управляющих LORDATEC такого нет.");
                }
            }

            // Managers with equal request counts are ordered by name.
            var rows = managers.Select(m =>
            {
                // A manager with no statistics gets an all-zero Stats and is dropped by the filter
                // below; a null INN is looked up as "".
                statsByInn.TryGetValue(m.inn ?? "", out ManagerPackageScanner.Stats st);
                return new { manager = m, stats = st ?? new ManagerPackageScanner.Stats() };
            })
                               // Во входящих они есть — столбик состояний пустым не оставляем.
                               .Where(x => x.stats.SignRequest > 0 || x.stats.Delivered > 0
                                        || x.stats.Error > 0 || x.stats.Answer > 0)
                               // Тех, кто чаще запрашивает подпись, — ближе к началу грида.
                               .OrderByDescending(x => x.stats.SignRequest)
                               .ThenBy(x => x.manager.name)
                               .ToList();

            // Same paging rules as ToSignGrid, applied after filtering and sorting.
            int page = ParseInt(queryParams["page"], 1);
            int rowsOnPage = ParseInt(queryParams["rows"], 10);
            int totalCount = rows.Count;
            int totalPages = CalcTotalPages(totalCount, rowsOnPage);
            if (page > totalPages && totalPages > 0) page = totalPages;
            int startIdx = rowsOnPage > 0 ? (page - 1) * rowsOnPage : 0;
            var pageItems = rowsOnPage > 0 ? rows.Skip(startIdx).Take(rowsOnPage).ToList() : rows;

            // The state cell holds the counts in the order Delivered/Error/SignRequest/Answer,
            // e.g. "2/0/5/1"; the signature column holds the count as a number.
            var cells = pageItems.Select(x => new Dictionary<string, object>{
                { "инн", x.manager.inn },
                { "ау", x.manager.name ?? "" },
                { "состояние", $"{x.stats.Delivered}/{x.stats.Error}/{x.stats.SignRequest}/{x.stats.Answer}" },
                { "подпись", x.stats.SignRequest }
            });
            var response = new
            {
                page,
                total = totalPages,
                records = totalCount,
                rows = cells
            };
            return Ajax.AnswerOk(Newtonsoft.Json.JsonConvert.SerializeObject(response), "application/json");
        }

        /// <summary>
        /// Варианты выпадающего списка для фильтра по виду документа.
        /// </summary>
        public static BrowserAjaxResult TTypeOptions(List<SignRequestItem> queue)
        {
            // A fixed list: each value equals a document name, so an "eq" filter matches
            // item.document exactly, and the empty value disables the filter.
            return Ajax.AnswerOk(
                "<select>" +
                "<option value=''>Все документы</option>" +
                "<option value='Квитанция о получении'>Квитанция о получении</option>" +
                "<option value='Подтверждение подготовки отправки'>Подтверждение подготовки отправки</option>" +
                "<option value='Свидетельство регистрации содержимого'>Свидетельство регистрации содержимого</option>" +
                "<option value='Уведомление о доставке'>Уведомление о доставке</option>" +
                "<option value='Уведомление об ответе'>Уведомление об ответе</option>" +
                "</select>",
                "application/json");
        }

        #endregion Форм-фактор грида «Пакеты входящего документооборота»

        #region Хелперы

        private static int ParseInt(string s, int defaultVal)
        {
            int v;
            // null or non-numeric input returns the default; zero and negative numbers are
            // returned as parsed.
            return int.TryParse(s, out v) ? v : defaultVal;
        }

        /// <summary>Считает количество страниц с округлением вверх (от totalCount / rowsOnPage).</summary>
        private static int CalcTotalPages(int totalCount, int rowsOnPage)
        {
            // An empty result or a non-positive page size counts as one page, so page 1 is still
            // valid.
            if (rowsOnPage <= 0 || totalCount <= 0) return 1;
            int totalPages = totalCount / rowsOnPage;
            // Example: 23 items with 10 rows gives 2 full pages plus a remainder of 3, so 3 pages.
            if (totalCount % rowsOnPage != 0) totalPages++;
            return totalPages;
        }

        private static string FormatDate(string raw)
        {
            // Blank input shows as an empty cell.
            if (string.IsNullOrWhiteSpace(raw)) return "";
            // The invariant culture is tried first; day-first strings it rejects get a second
            // attempt with ru-RU.
            if (DateTime.TryParse(raw, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ||
                DateTime.TryParse(raw, Ru, DateTimeStyles.None, out d))
                return d.ToString("dd.MM.yyyy HH:mm", CultureInfo.InvariantCulture);
            // Text that neither culture can parse is shown unchanged.
            return raw;
        }

        #endregion Хелперы
    }
}
