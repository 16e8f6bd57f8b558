/*
 * Serves the embedded browser page's AJAX calls: browser_external_ajax reads the action query
 * parameter, uppercases it and dispatches to local handlers or helper classes, each yielding a
 * BrowserAjaxResult. Actions share instance state across calls, so order matters: StorageChoose
 * stores the cover letter used by the text, PDF, pack and commit actions; the certificate dialog
 * stores a thumbprint reused by later signing; EfrsbGet stores data used when packing. Dialogs run
 * on the owner window's thread, mail processing runs as a background task whose log the page
 * polls, and the signing window runs on its own STA thread.
 */
using valvinia.evrono.Classes.Services;
using valvinia.evrono.Data;
using valvinia.evrono.Models;
using valvinia.mod.evrono;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Windows;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace valvinia.evrono.Classes.Actions
{
    public class ExtAjax
    {
        /// <summary>
        /// One logger shared by all instances, configured in the constructor from the application
        /// config.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(ExtAjax));

        /// <summary>
        /// Link given to the constructor and passed on to repositories, signing, packing and
        /// statistics calls.
        /// </summary>
        private IMethod Связь_с_LORDATEC;
        /// <summary>
        /// Set by StorageChoose and null until then; PrepTextSign and PrepTextPdf read its Id, and
        /// pack and commit receive it.
        /// </summary>
        private ABRDCoverletter coverletter;
        /// <summary>
        /// Result of the last successful EfrsbGet; cleared at the start of each EfrsbGet, so a
        /// failed lookup leaves nothing for packing.
        /// </summary>
        private EfrsbData _efrsb;
        /// <summary>
        /// Requests shown in the sign grid; replaced on every reread and trimmed when RequestSign
        /// succeeds.
        /// </summary>
        private List<SignRequestItem> _signQueue;
        private List<ManagerSignInfo> _managers;
        private Form _uiOwner;
        /// <summary>
        /// Set before the mail task starts and cleared in its finally block; volatile because
        /// status polls read it while the task writes it.
        /// </summary>
        private volatile bool _mailRunning;
        /// <summary>
        /// Settings key for the base address of the EfrsbGet request; AbrdUrlDefault is used when
        /// the setting is blank.
        /// </summary>
        private const string AbrdUrlSettingKey = "valvinia.mod.evrono.abrd.url";
        private const string AbrdUrlDefault    = "http://registry-api.example";

        // HttpClient для GARTARO API (ЕФРСБ).
        private static readonly HttpClient GartaroApiClient =
            new HttpClient { Timeout = TimeSpan.FromSeconds(50) };

        /// <summary>
        /// Окно АБЭДО — владелец диалогов выбора сертификата и сохранения файлов.
        /// </summary>
        public void SetUiOwner(Form owner) { _uiOwner = owner; }

        /// <summary>
        /// Очередь запросов на подпись.
        /// </summary>
        public void SetSignQueue(List<SignRequestItem> queue) { _signQueue = queue; }

        /// <summary>
        /// Rereads the sign queue by passing ManagerPackageScanner.ScanForSign results through
        /// ТолькоЭтогоПау together with this instance's link.
        /// </summary>
        private List<SignRequestItem> ОчередьПодписиЭтогоПау() =>
            ManagerPackageScanner.ТолькоЭтогоПау(Связь_с_LORDATEC,
                ManagerPackageScanner.ScanForSign());

        /// <summary>
        /// Список управляющих с документами на подпись.
        /// </summary>
        public void SetManagers(List<ManagerSignInfo> managers) { _managers = managers; }

        /// <summary>
        /// Package file path read by LoadPackage, set once in the constructor.
        /// </summary>
        private string XMLFilePath = "";

        /// <summary>
        /// Thumbprint from the last certificate dialog; empty means none chosen yet or the dialog
        /// was cancelled. RequestToSign resets it and RequestSign prompts only while it is empty.
        /// </summary>
        private string thumbprint = "";

        /// <summary>
        /// Configures log4net from the application config, then only stores the path and link; the
        /// package file is not read until LoadPackage.
        /// </summary>
        public ExtAjax(string XML, IMethod pau)
        {
            // Внутренняя диагностика log4net не выводится.
            log4net.Util.LogLog.QuietMode = true;
            log4net.Config.XmlConfigurator.Configure();
            XMLFilePath = XML;
            Связь_с_LORDATEC = pau;
        }

        /// <summary>
        /// Answers with the whole package file as text in a success/content object; a missing file
        /// or a read failure yields an error result instead.
        /// </summary>
        private BrowserAjaxResult LoadPackage()
        {
            log.Debug("Load " + XMLFilePath);
            var result = new { success = false, content = "" };
            if (!File.Exists(XMLFilePath))
            {
                return Ajax.HandleError("Ошибка чтения пакета");
            }
            try
            {
                var raw = File.ReadAllText(XMLFilePath);
                result = new { success = true, content = raw };
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Ошибка чтения пакета", ex);
            }
            return Ajax.AnswerSerializeOk(result, false);
        }

        /// <summary>
        /// Parses the posted body as XML into ABRDCoverletter, replacing any earlier cover letter.
        /// </summary>
        public void StorageChoose(object json_post_data)
        {
            var jsonString = json_post_data?.ToString();
            var serializer = new XmlSerializer(typeof(ABRDCoverletter));
            using (var reader = new StringReader(jsonString)) 
            {
                coverletter = (ABRDCoverletter)serializer.Deserialize(reader);
            }
        }

        /// <summary>
        /// Passes the select2 search text q to the repository together with the link.
        /// </summary>
        public BrowserAjaxResult ReceiverChoose(string q = null)
        {
            return Ajax.AnswerSerializeOk(ReceiversRepository.GetReceivers(Связь_с_LORDATEC, q), false);
        }

        public BrowserAjaxResult PTypeChoose()
        {
            return Ajax.AnswerSerializeOk(PTypeRepository.GetDefaultPType(), false);
        }

        /// <summary>
        /// Clears thumbprint first so a cancelled dialog leaves it empty. Off the owner's thread,
        /// Invoke runs the dialog on that thread and blocks until it closes, so thumbprint is set
        /// before this method returns.
        /// </summary>
        public void CertificateChoose(string inn = null)
        {
            thumbprint = "";

            var uiOwner = (_uiOwner != null && !_uiOwner.IsDisposed) ? _uiOwner : null;
            if (uiOwner != null && uiOwner.InvokeRequired) {
                uiOwner.Invoke(new Action(() => { thumbprint = ShowCertDialog(inn, uiOwner); }));
                return;
            }
            thumbprint = ShowCertDialog(inn, uiOwner);
        }

        private string ShowCertDialog(string inn, IWin32Window owner)
        {
            using (var dialog = new jalrotra.ChooseCertForm(inn))
            {
                // Parent order is the given owner, then the active form, then the first visible
                // open form titled АБЭДО; with none found the dialog opens without an owner.
                var parent = owner ?? Form.ActiveForm;
                if (parent == null)
                    foreach (Form f in System.Windows.Forms.Application.OpenForms)
                        if (f.Visible && string.Equals(f.Text, "АБЭДО", StringComparison.Ordinal))
                        {
                            parent = f;
                            break;
                        }
                DialogResult dialogResult = parent != null ? dialog.ShowDialog(parent) : dialog.ShowDialog();
                // Only OK yields a thumbprint; any other dialog result returns an empty string.
                return dialogResult == DialogResult.OK ? dialog.choosed_certificate_thumbprint() : "";
            }
        }

        // Обработка почты запускается в фоне; WebView опрашивает прогресс.
        private readonly List<string> _mailLog = new List<string>();

        /// <summary>
        /// A second call while this instance's run is active starts nothing and reports
        /// running=true, started=false.
        /// </summary>
        private BrowserAjaxResult MailProcessStart()
        {
            if (_mailRunning)
                return Ajax.AnswerSerializeOk(new { ok = true, running = true, started = false }, false);

            // busy=true means EVRONOFileProcess is already running from another caller, so no run
            // is started.
            if (EVRONOFileProcess.IsRunning)
                return Ajax.AnswerSerializeOk(new { ok = true, started = false, running = false, busy = true }, false);

            // The log is cleared and the flag set before the task starts, so a poll right after
            // this call sees an empty log and running=true.
            lock (_mailLog) { _mailLog.Clear(); }
            _mailRunning = true;

            var pau = Связь_с_LORDATEC;
            // Statistics are sent on the caller's thread before the background task begins.
            pau?.ОтправитьСтатистику(string.Empty, string.Empty, string.Empty, "PROCESS_INCOMING_MESSAGES");

            // The task is not awaited. A failure is logged and added as an err: line for the page.
            // The finally block rereads the sign queue before clearing _mailRunning, so once polls
            // see running=false the queue is already refreshed.
            Task.Run(() => {
                try {
                    // MessageAdded may be called from the processing thread, so each message is
                    // appended under the _mailLog lock.
                    var releaser = new EVRONOFileProcess(pau) {
                        MessageAdded = (message) => { lock (_mailLog) { _mailLog.Add(message); } }
                    };
                    releaser.StartProcess();
                } catch (Exception ex) {
                    log.Error("Ошибка обработки почты АБЭДО", ex);
                    lock (_mailLog) { _mailLog.Add("err:Обработка прервана: " + ex.Message); }
                } finally {
                    // Перечитать очередь запросов на подпись после обработки почты.
                    try { SetSignQueue(ОчередьПодписиЭтогоПау()); }
                    catch (Exception ex) { log.Error("Не удалось перечитать запросы на подпись после обработки почты", ex); }
                    _mailRunning = false;
                }
            });

            return Ajax.AnswerSerializeOk(new { ok = true, running = true, started = true }, false);
        }

        /// <summary>
        /// Returns the lines from index from onward, plus total and error counts; the page polls
        /// again with from set to the total it last got. Example: from="abc" parses to 0 and
        /// returns all lines; from=7 with 5 lines clamps to 5 and returns none.
        /// </summary>
        private BrowserAjaxResult MailProcessStatus(string fromParam)
        {
            int from;
            if (!int.TryParse(fromParam, out from)) from = 0;

            List<string> newLines;
            int total;
            lock (_mailLog)
            {
                total = _mailLog.Count;
                if (from < 0) from = 0;
                if (from > total) from = total;
                newLines = _mailLog.GetRange(from, total - from);
            }
            // Errors counts every err: line in the whole log, not only the new ones, under a
            // second lock, so lines added between the two locks may be counted.
            int errors = 0;
            lock (_mailLog)
                foreach (var l in _mailLog)
                    if (l != null && l.StartsWith("err:")) errors++;
            return Ajax.AnswerSerializeOk(new { ok = true, running = _mailRunning, total, errors, lines = newLines }, false);
        }

        /// <summary>
        /// A blank INN fails at once; queue items match when their trimmed inn_signer equals the
        /// trimmed INN.
        /// </summary>
        private BrowserAjaxResult OpenSignWindow(string inn)
        {
            inn = (inn ?? "").Trim();
            if (string.IsNullOrEmpty(inn))
                return Ajax.HandleError("Не указан ИНН арбитражного управляющего.");

            var queue = (_signQueue ?? new List<SignRequestItem>())
                .Where(x => inn == (x.inn_signer ?? "").Trim()).ToList();

            // Окно подписания открывается в отдельном STA‑потоке со своим циклом сообщений.
            Exception threadEx = null;
            // WinForms needs an STA thread for the window's message loop; Join blocks this call
            // until the window closes.
            var t = new Thread(() => {
                // Gives the new thread a WinForms context so async continuations inside the window
                // return to that thread.
                SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
                try {
                    var evrono = new EVRONO(false);
                    using (var form = evrono.Sign(Связь_с_LORDATEC, queue, inn)) {
                        form.StartPosition = FormStartPosition.CenterScreen;
                        System.Windows.Forms.Application.Run(form);
                    }
                } catch (Exception ex) {
                    // Exceptions are kept and reported after Join, because they do not reach the
                    // caller's thread by themselves.
                    threadEx = ex;
                    log.Error("Ошибка окна подписания документов для ИНН " + inn, ex);
                }
            });
            t.SetApartmentState(ApartmentState.STA);
            t.IsBackground = true;
            t.Start();
            t.Join();

            // A failed window returns an error without rereading; on success the queue is reread
            // from packages before answering.
            if (threadEx != null)
                return Ajax.HandleError("Не удалось открыть окно подписания: " + threadEx.Message);

            // Обновить очередь запросов на подпись
            _signQueue = ОчередьПодписиЭтогоПау();
            return Ajax.AnswerOk("{\"ok\":true}", "application/json");
        }

        /// <summary>Сохранить приложение документа на диск: путь выбирает пользователь.</summary>
        private BrowserAjaxResult SaveAttachment(object post_data)
        {
            try
            {
                // The body is a JSON object of strings; content is required and filename is
                // optional. Any exception, including malformed base64, becomes an error result.
                var json = post_data?.ToString();
                if (string.IsNullOrEmpty(json))
                    return Ajax.HandleError("Пустой запрос на сохранение приложения.");
                var args = Newtonsoft.Json.JsonConvert.DeserializeObject<Dictionary<string, string>>(json);
                var content = args != null && args.ContainsKey("content") ? args["content"] : null;
                if (string.IsNullOrEmpty(content))
                    return Ajax.HandleError("Нет данных приложения для сохранения.");

                byte[] bytes = DecodeContent(content);
                var fileName = SafeFileName(args.ContainsKey("filename") ? args["filename"] : null);

                string savedPath = null;
                // RunOnUi blocks until the dialog closes, so savedPath holds the user's choice on
                // the next line.
                RunOnUi(() =>
                {
                    using (var dlg = new SaveFileDialog()) {
                        dlg.FileName = fileName;
                        dlg.Filter = "Все файлы (*.*)|*.*";
                        dlg.OverwritePrompt = true;
                        var owner = (_uiOwner != null && !_uiOwner.IsDisposed) ? _uiOwner : null;
                        var r = owner != null ? dlg.ShowDialog(owner) : dlg.ShowDialog();
                        if (r == DialogResult.OK) savedPath = dlg.FileName;
                    }
                });

                // A cancelled dialog is reported as success with cancelled=true, not as an error.
                if (string.IsNullOrEmpty(savedPath))
                    return Ajax.AnswerOk("{\"ok\":true,\"cancelled\":true}", "application/json");

                File.WriteAllBytes(savedPath, bytes);
                return Ajax.AnswerOk("{\"ok\":true}", "application/json");
            }
            catch (Exception ex)
            {
                return Ajax.HandleError("Не удалось сохранить приложение", ex);
            }
        }

        /// <summary>Выполнить действие в потоке окна АБЭДО (нужен с диалогами и Invoke).</summary>
        private void RunOnUi(Action action)
        {
            // Runs synchronously either way: through Invoke when off the owner's thread, otherwise
            // directly, including when there is no usable owner.
            var owner = (_uiOwner != null && !_uiOwner.IsDisposed) ? _uiOwner : null;
            if (owner != null && owner.InvokeRequired) { owner.Invoke(action); return; }
            action();
        }

        /// <summary>Контент может прийти как чистый base64 или как data-URL (data:...;base64,...).</summary>
        private static byte[] DecodeContent(string content)
        {
            // Only input starting with data: is cut after its first comma; anything else is
            // decoded whole. Example: data:x;base64,AAAA decodes just AAAA.
            int comma = content.IndexOf(',');
            string base64 = content.StartsWith("data:", StringComparison.OrdinalIgnoreCase) && comma >= 0
                ? content.Substring(comma + 1)
                : content;
            return Convert.FromBase64String(base64);
        }

        /// <summary>Имя файла без символов, недопустимых в пути Windows.</summary>
        private static string SafeFileName(string name)
        {
            // Blank names become attachment, and each invalid character becomes an underscore, so
            // a/b:c.pdf becomes a_b_c.pdf.
            if (string.IsNullOrWhiteSpace(name)) return "attachment";
            foreach (char c in Path.GetInvalidFileNameChars())
                name = name.Replace(c, '_');
            return name;
        }

        /// <summary>JS шлёт параметры: inn, sender_inn, case, efrsb.</summary>
        private async Task<BrowserAjaxResult> EfrsbGet(NameValueCollection queryParams)
        {
            // Cleared first, so every early return below leaves _efrsb null.
            _efrsb = null;
            var efrsb = new EfrsbData {
                DebtorINN = queryParams["inn"] ?? "",
                SenderINN = queryParams["sender_inn"] ?? "",
                CaseNumber = queryParams["case"] ?? "",
                MessageNumber = queryParams["efrsb"] ?? "",
            };
            var debtorInn = efrsb.DebtorINN;
            // Only the debtor INN is required; the other three parameters may be empty.
            if (string.IsNullOrEmpty(debtorInn))
                return Ajax.AnswerSerializeOk(new { ok = false, message = "Не задан ИНН должника." }, false);

            JObject data;
            try {
                var baseUrl = ReceiversRepository.GetSetting(Связь_с_LORDATEC, AbrdUrlSettingKey);
                if (string.IsNullOrWhiteSpace(baseUrl))
                    baseUrl = AbrdUrlDefault;

                // Trailing slashes of the base are trimmed before the path is appended, and each
                // value is URL-escaped; empty values are still sent as empty parameters.
                var url = baseUrl.Trim().TrimEnd('/') + "/gartaro-api.php?action=efrsb.get"
                    + "&inn=" + Uri.EscapeDataString(debtorInn)
                    + "&sender_inn=" + Uri.EscapeDataString(efrsb.SenderINN)
                    + "&case=" + Uri.EscapeDataString(efrsb.CaseNumber)
                    + "&efrsb=" + Uri.EscapeDataString(efrsb.MessageNumber);
                log.Info("Запрос данных ЕФРСБ: " + url);

                // Uses the shared client with its 50-second timeout; a non-success status throws,
                // and the catch below handles it like a network failure.
                using (var response = await GartaroApiClient.GetAsync(url)) {
                    response.EnsureSuccessStatusCode();
                    data = JObject.Parse(await response.Content.ReadAsStringAsync());
                }
            } catch (Exception ex) {
                log.Error("Не удалось получить данные ЕФРСБ для должника ИНН " + debtorInn, ex);
                return Ajax.AnswerSerializeOk(new { ok = false, message = "Не удалось получить данные ЕФРСБ, повторите позже." }, false);
            }

            // A missing or false ok counts as failure; the server's message is passed on when
            // present, otherwise a fixed text.
            if (data.Value<bool?>("ok") != true) {
                var msg = data.Value<string>("message");
                log.Warn("ЕФРСБ, должник ИНН " + debtorInn + ": " + msg);
                return Ajax.AnswerSerializeOk(new { ok = false,
                    message = string.IsNullOrEmpty(msg) ? "Данные ЕФРСБ не получены." : msg }, false);
            }
            var results = data["results"] as JObject;
            efrsb.BankruptId = results?["bankruptId"]?.ToString();
            // GUIDs are lowercased and missing ones become empty strings, while a missing
            // bankruptId stays null and fails the check below, as does "0".
            efrsb.BankruptGuid = results?["bankruptGuid"]?.ToString().ToLowerInvariant() ?? "";
            efrsb.EfrsbMessageGuid = results?["efrsbMessageGuid"]?.ToString().ToLowerInvariant() ?? "";
            if (string.IsNullOrEmpty(efrsb.BankruptId) || efrsb.BankruptId == "0") {
                log.Warn("ЕФРСБ, должник ИНН " + debtorInn + ": в ответе нет bankruptId");
                return Ajax.AnswerSerializeOk(new { ok = false, message = "Данные ЕФРСБ не получены." }, false);
            }

            // Stored only after every check passes; StoragePackAndSign reads it later.
            _efrsb = efrsb;
            log.Info("Данные ЕФРСБ должника ИНН " + debtorInn + ": BankruptId=" + efrsb.BankruptId
                + ", bankruptGuid=" + efrsb.BankruptGuid + ", efrsbMessageGuid=" + efrsb.EfrsbMessageGuid);
            return Ajax.AnswerSerializeOk(new { ok = true, efrsb = new {
                bankruptId = efrsb.BankruptId, bankruptguid = efrsb.BankruptGuid, efrsbmsgguid = efrsb.EfrsbMessageGuid }}, false);
        }

        /// <summary>
        /// The action value is uppercased before matching, so its case in the URL does not matter;
        /// an unknown action returns an error naming it.
        /// </summary>
        public async Task<BrowserAjaxResult> browser_external_ajax(string http_method, string url, object post_data)
        {

            var uri = new Uri(url);
            var queryParams = HttpUtility.ParseQueryString(uri.Query);
            var action = queryParams["action"].ToUpper();

            switch (action)
            {
                case ActionTypes.PauContent:
                    return LoadPackage();
                case ActionTypes.SenderSelect:
                    return default;
                case ActionTypes.ReceiverSelect:
                    return ReceiverChoose(queryParams["q"]);
                case ActionTypes.ProcedureSelect:
                    return default;
                case ActionTypes.PTypeSelect:
                    return PTypeChoose();
                case "POSTCARD.REPLY-TO.SELECT2":
                    return Ajax.AnswerOk("{\"results\": []}", "application/json");
                // Stores the cover letter and always answers with a fixed storage id of 1.
                case ActionTypes.StorageChoose:
                    StorageChoose(post_data);
                    return Ajax.AnswerOk("{ \"id_storage\": 1}", "application/json");
                case ActionTypes.PrepCalcHash:
                    return Hash.CalcHash(post_data, new Classes.GOSTFunc.GOSTService());
                case ActionTypes.PrepTextHashSize:
                    return Hash.TextHash(post_data, new Classes.GOSTFunc.GOSTService());
                // Opens the certificate dialog on every text-sign call, with the cover letter
                // sender's INN when present, then signs with the thumbprint it returns.
                case ActionTypes.PrepTextSign:
                    CertificateChoose(coverletter?.Sender?.INN);
                    return SignData.TextSign(post_data, Связь_с_LORDATEC, coverletter.Id, 
                        new Classes.GOSTFunc.GOSTService(), thumbprint);
                case ActionTypes.PrepTextPdf:
                    return PDF.TextPDF(post_data, Связь_с_LORDATEC, coverletter.Id, 
                        new Classes.GOSTFunc.GOSTService());
                // Packs with the cover letter, the stored registry data (null unless EfrsbGet
                // succeeded) and the thumbprint from an earlier dialog.
                case ActionTypes.StoragePackAndSign:
                    return await ZipPackage.CreateZipPackage(post_data, queryParams[ActionTypes.ParamGuidPostcard], 
                        Связь_с_LORDATEC, coverletter, _efrsb, 
                        new Classes.GOSTFunc.GOSTService(), thumbprint);
                case ActionTypes.StorageCommit:
                    return ZipPackage.CommitPackage(queryParams[ActionTypes.ParamGuidPostcard], Связь_с_LORDATEC, coverletter);
                case ActionTypes.EfrsbGet:
                    return await EfrsbGet(queryParams);
                case ActionTypes.Sender:
                    return Ajax.AnswerSerializeOk(PAUData.GetSenderItem(Связь_с_LORDATEC), false);
                case ActionTypes.Procedure:
                    return Ajax.AnswerSerializeOk(PAUData.GetProcedureItem(Связь_с_LORDATEC), false);
                case ActionTypes.RequestToSign:
                    thumbprint = ""; // при открытии окна подписания выбираем сертификат заново
                    _signQueue = ОчередьПодписиЭтогоПау(); // перечитать очередь
                    return SignRequestAjax.ToSignGrid(_signQueue, queryParams);
                case ActionTypes.RequestToSignManagers:
                    return SignRequestAjax.ToManagersGrid(_managers, queryParams, Связь_с_LORDATEC);
                case ActionTypes.RequestSignWindow:
                    return OpenSignWindow(queryParams["inn"]);
                case ActionTypes.MailProcess:
                    return MailProcessStart();
                case ActionTypes.MailProcessStatus:
                    return MailProcessStatus(queryParams["from"]);
                case ActionTypes.RequestTType:
                    return SignRequestAjax.TTypeOptions(_signQueue);
                case ActionTypes.RequestToSignCount:
                    // Reports 0 records when no queue has been set.
                    return Ajax.AnswerOk($"{{\"records\":{_signQueue?.Count ?? 0}}}", "application/json");
                case ActionTypes.RequestSign:
                    // The dialog opens only while no thumbprint is held, and statistics are sent
                    // only when it yields one; later calls reuse that thumbprint.
                    if (string.IsNullOrEmpty(thumbprint))
                    {
                        CertificateChoose(queryParams["inn"]);
                        if (!string.IsNullOrEmpty(thumbprint))
                            Связь_с_LORDATEC?.ОтправитьСтатистику(string.Empty, string.Empty, string.Empty, "SIGN_NOTIFICATIONS");
                    }
                    var signResult = SignRequestAjax.SignItem(queryParams, thumbprint, Связь_с_LORDATEC);
                    // On success the signed item is dropped from the local queue by guid_ticket,
                    // so counts and grids update without a rescan.
                    if (signResult.Success)
                        _signQueue?.RemoveAll(x => x.guid_ticket == queryParams["guid_ticket"]);
                    return signResult;
                case ActionTypes.RequestSignSelected:
                    Связь_с_LORDATEC?.ОтправитьСтатистику(string.Empty, string.Empty, string.Empty, "SIGN_SELECTED");
                    return Ajax.AnswerOk("{\"ok\":true}", "application/json");
                case ActionTypes.RequestSignAll:
                    Связь_с_LORDATEC?.ОтправитьСтатистику(string.Empty, string.Empty, string.Empty, "SIGN_ALL");
                    return Ajax.AnswerOk("{\"ok\":true}", "application/json");
                case ActionTypes.AttachmentSave:
                    return SaveAttachment(post_data);
                case ActionTypes.LoadTicket:
                    return Ajax.AnswerOk(Classes.Helpers.Ticket.LoadTicketFromPackage(queryParams), "application/json");
                case ActionTypes.TicketText:
                    return Classes.Helpers.Ticket.TextFromPackage(queryParams);
                case ActionTypes.TicketSignature:
                    return Classes.Helpers.Ticket.SignatureFromPackage(queryParams);
                case ActionTypes.TicketCert:
                    return Classes.Helpers.Ticket.CertificateFromPackage(queryParams);
                default:
                    return Ajax.HandleError("Unknown action - '" + action + "'");
            }
        }
    }
}
