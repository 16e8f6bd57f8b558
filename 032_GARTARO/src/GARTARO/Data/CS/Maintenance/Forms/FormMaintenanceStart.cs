/*
 * Drives the database maintenance settings dialog, whose UI is a web page hosted in a WebView2
 * container that calls this form's public methods as its scripting object. The page asks for its
 * data with GetContent, lets the user pick procedures through OpenClosingProceduresForm and
 * OpenDeletingProceduresForm, and submits with SaveContent. Each of these returns a request id at
 * once and answers later through window.externalObj.success or window.externalObj.fail. The work
 * runs on thread-pool tasks, while modal dialogs, alerts and script calls are marshalled back to
 * the UI thread. The model and the two procedure-selection dictionaries are shared state: loading,
 * the dialogs and saving replace them, and Settings reads them after an OK close.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;
using GARTARO.Data.CS.Maintenance.BO;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using Npgsql;
using OBVEVO.Common.CS;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;

namespace GARTARO.Data.CS.Maintenance.Forms
{
    /// <summary>
    /// Форма с параметрами оптимизации БД.
    /// </summary>
    [ComVisible(true)]
    public class FormMaintenanceStart : Form, IMaintenanceStart
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(FormMaintenanceStart));

        private readonly MaintenanceBO _maintenanceBO;
        private readonly IMaintenanceBridge _maintenanceBridge;
        private readonly Guid? _managerId;
        /// <summary>
        /// Current settings shown on the page. Until BuildContentJson replaces it, this is the
        /// placeholder made in the constructor; each save overwrites it with the page's data.
        /// </summary>
        private MaintenanceInfo _model;
        
        /// <summary>
        /// Получить настроки параметров обслуживания.
        /// </summary>
        public MaintenanceSettings Settings
        {
            get
            {
                // Settings exist only after a successful save, so a cancelled or not-yet-validated
                // dialog yields null.
                if (DialogResult != DialogResult.OK)
                {
                    return null;
                }

                // Compaction is requested exactly when the database is MS Access.
                var settings = new MaintenanceSettings
                {
                    DoCompact = _model.IsMSAccess,
                    ParentForm = ParentForm
                };
                // Both lists start empty, so callers get a non-null sequence even when the related
                // option is off.
                settings.CloseProcedures = Enumerable.Empty<Guid>();
                settings.DeletingProcedures = Enumerable.Empty<Guid>();

                if (_model.CloseProcedures)
                {
                    // Only entries whose flag is true are kept; for example, {A: true, B: false}
                    // gives a list holding just A.
                    settings.CloseProcedures = _closingProceduresIds.Where(entry => entry.Value).Select(entry => entry.Key).ToList();
                }

                // Deletion is left empty for a one-debtor license even if the model flag is set.
                if (_model.DeleteProcedures && !_model.IsLicenseOneDebtor)
                {
                    settings.DeletingProcedures = _deletingProceduresIds.Where(entry=> entry.Value).Select(entry => entry.Key).ToList();
                }
                return settings;
            }
        }

        /// <summary>
        /// Оттложить оптимизацию БД.
        /// </summary>
        public bool RemindMaintenanceLater
        {
            get { return _model.RemindLater; }
        }

        /// <summary>
        /// Дата, когда необходимо отложить оптимизацию.
        /// </summary>
        public DateTime? RemindLaterDate
        {
            // Returns null unless postponement was chosen, so the stored date is ignored when
            // RemindLater is false.
            get { return !_model.RemindLater ? new DateTime?() : _model.RemindDate; }
        }

        /// <summary>
        /// Maps procedure id to its selection flag. BuildContentJson fills these, and a selection
        /// dialog replaces its dictionary when it returns OK.
        /// </summary>
        private Dictionary<Guid, bool> _closingProceduresIds = new Dictionary<Guid, bool>();
        private Dictionary<Guid, bool> _deletingProceduresIds = new Dictionary<Guid, bool>();
        
        /// <summary>
        ///  Конструктор формы.
        /// </summary>
        /// <param name="bridge">Интерфейс подключения и получения данных.</param>
        /// <param name="managerId">Id менеджера, по договору которого был определял период обсуживания БД.</param>
        public FormMaintenanceStart(IMaintenanceBridge bridge, Guid? managerId)
        {
            InitializeComponent();
            _maintenanceBridge = bridge;
            _managerId = managerId;
            // The business object works over the bridge's connection and serves the loading,
            // procedure and replica queries below.
            _maintenanceBO = new MaintenanceBO(_maintenanceBridge.Connection);
            _model = new MaintenanceInfo();
            // The default postponement is one day from now; the page may send another date on
            // save.
            _model.RemindDate = DateTime.Now.AddDays(1);
        }

        /// <summary>
        ///  Обработчик события Load на форме.
        /// </summary>
        private void FormMaintenanceStart_Load(object sender, EventArgs e)
        {
            // The form is exposed to page script, under the name set in InitializeComponent,
            // before navigating, so the page can call back as soon as it loads.
            webBrowser.ObjectForScriptng = this;
            string url = (new Uri(PathHelper.MaintenanceIndex)).ToString();
            webBrowser.Navigate(url);
        }

        /// <summary>
        /// Загрузить метаданные формы.
        /// </summary>
        public string GetContent()
        {
            // The id is returned synchronously and echoed in the success or fail script call,
            // which lets the page match the asynchronous answer to its request.
            Guid requestId = Guid.NewGuid();
            Task.Run(BuildContentJson).ContinueWith(t => SendResult(requestId, t, "Произошла ошибка при загрузке настроек формы " + Text + "."));
            return requestId.ToString();
        }

        /// <summary>
        /// Закрытия формы.
        /// </summary>
        public void CloseForm()
        {
            // Setting Cancel before closing makes Settings return null for the caller.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Сохранить изменения формы.
        /// </summary>
        public string SaveContent(string jsonFormSettings)
        {
            Guid requestId = Guid.NewGuid();
            // Validation runs off the UI thread; ApplySavedSettings sets DialogResult to OK only
            // when all checks pass.
            Task.Run(() => ApplySavedSettings(jsonFormSettings))
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            Alert("Произошла ошибка при сохранении изменений формы " + Text + ".", t.Exception.InnerException);
                            Invoke("window.externalObj.fail", requestId, t.Exception.InnerException.Message);
                        }
                        else
                        {
                            // On OK the form closes without answering the page. Otherwise the page
                            // gets success and the form stays open after the warnings, for example
                            // when other users are still connected.
                            if (DialogResult == DialogResult.OK)
                            {
                                Close();
                            }
                            else
                            {
                                Invoke("window.externalObj.success", requestId, null);
                            }
                        }
                    });
            return requestId.ToString();
        }

        /// <summary>
        /// Открыть страницу инструкции по оптимизации БД.
        /// </summary>
        public void OpenInstruction()
        {
            try
            {
                var url = Interop.Instruction.InstructionUrlHelper.GetUrl(Interop.Instruction.InstructionUrlIds.MaintenanceDatabase);
                // Opens the instruction URL in the default browser; failures are only logged, so
                // the dialog keeps working.
                System.Diagnostics.Process.Start(url);
            }
            catch (Exception ex)
            {
                _log.Error("Произошла ошибка при открытии ссылки на инструкцию по оптимизации БД, в браузере по умолчанию.", ex);
            }
        }

        /// <summary>
        /// Открыть форму с закрытием процедур.
        /// </summary>
        public string OpenClosingProceduresForm()
        {
            Guid requestId = Guid.NewGuid();
            // The dialog must run on the UI thread, so the task only marshals to it and waits. Its
            // JSON result, or null when cancelled, is sent to the page.
            Task.Run(ShowClosingProceduresDialog)
                .ContinueWith(t =>
                                  {
                                      SendResult(requestId, t, "Произошла ошибка при сохранении настроек выбранных процедур на закрытие.");
                                  });
            return requestId.ToString();
        }

        /// <summary>
        /// Открыть форму с удалением процедур.
        /// </summary>
        public string OpenDeletingProceduresForm()
        {
            Guid requestId = Guid.NewGuid();
            Task.Run(ShowDeletingProceduresDialog)
                .ContinueWith(t =>
                {
                    SendResult(requestId, t, "Произошла ошибка при сохранении настроек выбранных процедур на удаление.");
                });
            return requestId.ToString();
        }

        /// <summary>
        /// Loads the model and both dictionaries for _managerId. It must run before saving or the
        /// selection dialogs so that they see loaded data.
        /// </summary>
        private string BuildContentJson()
        {
            MaintenanceInfo info = _maintenanceBO.GetMaintenanceInfo(_managerId);
            _closingProceduresIds = _maintenanceBO.GetProceduresIdsForClose(_managerId);
            _deletingProceduresIds = _maintenanceBO.GetProceduresIdsForDelete(_managerId);
            info.ClosingProceduresCount = _closingProceduresIds.Count;
            // Selected counts start equal to the totals; for example, 5 procedures found are
            // reported as 5 of 5 selected.
            info.ClosingProceduresSelectedCount = _closingProceduresIds.Count;
            info.DeletingProceduresCount = _deletingProceduresIds.Count;
            info.DeletingProceduresSelectedCount = _deletingProceduresIds.Count;
            info.IsLicenseOneDebtor = _maintenanceBridge.IsLicenseOneDebtor();
            // ApplySavedSettings deserializes with the same date format, so dates round-trip
            // between the page and the model.
            var jsonSettings = new JsonSerializerSettings { DateFormatString = "dd.MM.yyyy HH:mm:ss" };
            // Stored before serializing so that later calls read the loaded model.
            _model = info;
            return JsonConvert.SerializeObject(info, jsonSettings);
        }

        private void ApplySavedSettings(string jsonFormSettings)
        {
            var jsonSettings = new JsonSerializerSettings { DateFormatString = "dd.MM.yyyy HH:mm:ss" };
            MaintenanceInfo info = JsonConvert.DeserializeObject<MaintenanceInfo>(jsonFormSettings, jsonSettings);
            // Page input cannot enable deletion under a one-debtor license, because this flag is
            // read from the loaded model rather than the incoming JSON.
            if (_model.IsLicenseOneDebtor)
            {
                info.DeleteProcedures = false;
            }
            _model = info;

            DialogResult result = DialogResult.OK;
            // The checks apply only when running now; choosing to be reminded later always ends
            // with OK.
            if (!_model.RemindLater)
            {
                // An option counts only if it is ticked and at least one procedure is selected;
                // for example, closing ticked with 0 selected gives false.
                bool hasClosing = _model.CloseProcedures && GetCountSelected(_closingProceduresIds) > 0;
                bool hasDeleting = _model.DeleteProcedures && GetCountSelected(_deletingProceduresIds) > 0;
                // A non-Access database with no effective option has nothing to do, while an
                // Access database always allows compaction.
                if (!_model.IsMSAccess && !hasClosing && !hasDeleting)
                {
                    var message = new StringBuilder();
                    message.AppendLine("Для запуска оптимизации базы данных требуется чтобы была отмечена хотя бы одна галочка:");
                    message.AppendLine("- Сжатие и восстановление базы данных;");
                    message.AppendLine("- Закрытие процедур (при наличии хотя бы одной отмеченной процедуры на закрытие).");
                    message.AppendLine("- Экспорт и удаление процедур (при наличии хотя бы одной отмеченной процедуры).");
                    Warning(message.ToString());
                    result = DialogResult.None;
                }
                // More than one active connection means others are connected besides this one.
                // Each failing check shows its own warning, so several can appear in one save.
                if (_maintenanceBridge.GetActiveConnectionsCount() > 1)
                {
                    Warning("Для запуска оптимизации базы данных попросите всех пользователей закрыть программу \"Помощник Арбитражного Управляющего\".");
                    result = DialogResult.None;
                }
                if (_maintenanceBO.IsReplicaBase())
                {
                    Warning("Оптимизация базы данных недоступна в автономном режиме. Для запуска оптимизации базы данных перейдите в основной режим.");
                    result = DialogResult.None;
                }
            }
            // Assigned from the worker thread. OK leads SaveContent to close the form; None keeps
            // it open.
            DialogResult = result;
        }

        private string ShowClosingProceduresDialog()
        {
            // Invoke blocks the task until the modal dialog closes on the UI thread, then returns
            // its string.
            return (string)Invoke(new Func<string>(RunClosingProceduresDialog));
        }

        private string RunClosingProceduresDialog()
        {
            // The current dictionary is passed in, so the dialog starts from the previous
            // selection.
            using (var form = new FormClosingProceduresList(_maintenanceBO, _managerId, _closingProceduresIds))
            {
                if (form.ShowDialog(this) == DialogResult.OK)
                {
                    _closingProceduresIds = form.ClosingProcedures;
                    _model.ClosingProceduresCount = _closingProceduresIds.Count;
                    int selectedCount = GetCountSelected(_closingProceduresIds);
                    _model.ClosingProceduresSelectedCount = selectedCount;
                    // Cleared first, so a stale name doesn't remain when the count is not exactly
                    // one.
                    _model.SingleClosingProcedureName = null;
                    if (selectedCount == 1)
                    {
                        // With exactly one selection, the page can show that procedure by name
                        // instead of a count.
                        _model.SingleClosingProcedureName = GetProcedureNumberSelected(_closingProceduresIds);
                    }
                    return JsonConvert.SerializeObject(_model);
                }
            }
            // Cancelling returns null, which SendResult still sends to the page as a success with
            // no data.
            return null;
        }

        private string ShowDeletingProceduresDialog()
        {
            return (string)Invoke(new Func<string>(RunDeletingProceduresDialog));
        }

        private string RunDeletingProceduresDialog()
        {
            using (var form = new FormDeletingProcedures(_maintenanceBO, _managerId, _deletingProceduresIds))
            {
                if (form.ShowDialog(this) == DialogResult.OK)
                {
                    _deletingProceduresIds = form.DeletingProcedures;
                    _model.DeletingProceduresCount = _deletingProceduresIds.Count;
                    _model.DeletingProceduresSelectedCount = GetCountSelected(_deletingProceduresIds);
                    return JsonConvert.SerializeObject(_model);
                }
            }
            return null;
        }

        /// <summary>
        /// A null or empty dictionary gives 0; otherwise true flags are counted, so {A: true, B:
        /// true, C: false} gives 2.
        /// </summary>
        private int GetCountSelected(Dictionary<Guid, bool> dictionary)
        {
            if (dictionary == null || !dictionary.Any())
            {
                return 0;
            }
            return dictionary.Where(entry => entry.Value).Count();
        }

        private string GetProcedureNumberSelected(Dictionary<Guid, bool> dictionary)
        {
            if (dictionary == null || !dictionary.Any())
            {
                return string.Empty;
            }
            // With no true flag, FirstOrDefault returns a default pair whose key fails the check
            // below, giving an empty string.
            var selected = dictionary.FirstOrDefault(entry => entry.Value);
            if (selected.Key != default(Guid))
            {
                return _maintenanceBO.GetProcedureInfo(selected.Key).ToString();
            }
            return string.Empty;
        }
        
        private void SendResult<T>(Guid requestId, Task<T> task, string errorMessage = null)
        {
            SendResult(requestId.ToString(), task, errorMessage);
        }

        private void SendResult<T>(string requestId, Task<T> task, string errorMessage = null)
        {
            if (task.IsFaulted)
            {
                // Without a caller message, the alert shows the exception's own message; the page
                // receives the raw message in both cases.
                if (string.IsNullOrEmpty(errorMessage))
                {
                    errorMessage = task.Exception.InnerException.Message;
                }
                Alert(errorMessage, task.Exception.InnerException);
                Invoke("window.externalObj.fail", requestId, task.Exception.InnerException.Message);
                return;
            }

            // Reached only for tasks that did not fault; the result, possibly null, is passed as
            // the script argument.
            Invoke("window.externalObj.success", requestId, task.Result);
        }

        private void Warning(string message)
        {
            try
            {
                // Marshals the message box to the UI thread. If the form is disposed in the
                // meantime, Invoke throws ObjectDisposedException, which is ignored.
                Invoke(new Action(() => AlertCS.Warning(this, message)));
            }
            catch (ObjectDisposedException)
            {
                
            }
        }

        private void Alert(string message, Exception ex)
        {
            try
            {
                // Follows the same pattern as Warning, for error alerts that carry exception
                // details.
                Invoke(new Action(() => AlertCS.Error(this, message, ex)));
            }
            catch (ObjectDisposedException)
            {

            }
        }

        /// <summary>
        /// The first argument is a string, not a Delegate, so calls such as
        /// Invoke("window.externalObj.success", ...) resolve here rather than to Control.Invoke.
        /// </summary>
        private void Invoke(string action, params object[] args)
        {
            // Script calls are dropped silently when the form or browser is gone or has no handle,
            // for example after the form closed on a successful save.
            if (IsDisposed || Disposing || !IsHandleCreated)
            {
                return;
            }
            if (!webBrowser.IsHandleCreated || webBrowser.IsDisposed)
            {
                return;
            }
            // Turns the function name and its arguments into script text for the page.
            var code = JavascriptCodeHelper.GetJavascriptCode(action, args);
            Action<string> invokeAction = InvokeScriptInternal;
            try
            {
                // Control.Invoke runs the script on the UI thread; a disposal that races with this
                // call is ignored.
                Invoke(invokeAction, code);
            }
            catch (ObjectDisposedException)
            {

            }
        }

        private void InvokeScriptInternal(string code)
        {
            webBrowser.InvokeScript(code);
        }
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Code generate by designer

        /// <summary>
        ///  Обязательная переменная конструктора.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        ///  Инициализация компонентов формы.
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.Dock = DockStyle.Fill;
            this.webBrowser.IsAvailableBrowserWarnMessages = false;
            this.webBrowser.IsAvailableConsoleMessages = true;
            this.webBrowser.IsAvailableRuntimeErrorMessages = true;
            this.webBrowser.IsBuiltInErrorPageEnabled = false;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.ObjectForScriptingName = "external";
            this.webBrowser.Size = new System.Drawing.Size(770, 492);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.UserAgent = "";
            // 
            // FormMaintenanceStart2
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(770, 492);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMaintenanceStart2";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Параметры оптимизации базы данных";
            this.Load += new System.EventHandler(this.FormMaintenanceStart_Load);
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Hosts the maintenance page; the designer makes it fill the form and expose this object
        /// under the name "external".
        /// </summary>
        private UCWebView2Container webBrowser;
    }
}
