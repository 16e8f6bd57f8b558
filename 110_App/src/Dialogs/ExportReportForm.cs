/*
 * Windows Forms dialog whose page, shown in a hosted browser control, drives an export by calling
 * the form's public methods, because Load hands the form itself to the control as its script
 * object. The page fetches default settings as JSON. StartProcessing runs a last-action-date
 * lookup on a worker thread and pushes the outcome back to the page through InvokeScriptSafe and
 * ExecuteScript. LoadRecords closes the dialog with OK when records were found, and CancelDialog
 * closes it with Cancel. The opener reads the kept records through GetRecords, and all data access
 * goes through the RecipientPicker given to the constructor.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using App.Data4;
using App.Data5;
using App.Resources;
using Bankruptcy.Core;

namespace Dialogs
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ExportReportForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Returns what the last LoadRecords call stored, or null before any call; it is set even
        /// when that call found nothing and left the dialog open.
        /// </summary>
        public IEnumerable<UserMapper.epq.ActionRecord> GetRecords()
        {
            return _records;
        }

        #region Constants + Static

        private const string IndexPage = "exportProps.index.html";
        /// <summary>
        /// Compared with &gt;= in LoadRecords, so exactly 10000 records already triggers the
        /// warning; the value is also built into _tooManyRecordsMessage.
        /// </summary>
        public const int MaxRecords = 10000;
        private const string NoRecordsMessage = "В указанном периоде отсутствуют записи";
        #endregion
        #region Fields
        private RecipientPicker _picker;
        private string _tooManyRecordsMessage = $"Выбрано записей превышает {MaxRecords}. Уточните параметры выбора";
        private System.ComponentModel.IContainer components;
        private GARTARO.WebView2Adapter.UCWebView2Container webBrowser;
        private IEnumerable<UserMapper.epq.ActionRecord> _records;
        #endregion
        #region Constructors
        /// <summary>
        /// Leaves _picker null, while every script-facing method except CancelDialog uses it, so an
        /// export form must be built with the constructor below.
        /// </summary>
        public ExportReportForm()
        {
            InitializeComponent();
        }

        public ExportReportForm(RecipientPicker picker)
        {
            InitializeComponent();
            _picker = picker;
        }
        #endregion
        #region Event Handlers
        private void ExportReportForm_Load(object sender, EventArgs e)
        {
            webBrowser.ObjectForScriptng = this;
            webBrowser.Navigate(AppPaths.CombineWithBase(StringTable.CLQ()));
        }
        #endregion

        #region Methods

        /// <summary>
        /// Метод для вызова из JS, возвращает параметры выгрузки по умолчанию для отображения в браузерной форме
        /// </summary>
        public string BuildDefaultExportRequest()
        {
            var procedures = _picker.LoadManagerProcedures(DbConnectionManager.Connection);
            var settings = new ExportSettings
            {
                ExportType = StringTable.CLq(),
                ForAllTime = false,
                ProcedureList = procedures
            };
            // Default period is the last week: today minus seven days through today, eight
            // calendar days counting both ends, each formatted with the current culture's short
            // date pattern.
            settings.PeriodStartDate = DateTime.Now.AddDays(-7).ToShortDateString();
            settings.PeriodFinishDate = DateTime.Now.ToShortDateString();
            settings.ShowInn = true;

            return JsonConvert.SerializeObject(settings, Formatting.Indented);
        }

        /// <summary>
        /// Returns the task id at once; the later callback carries the same id as its first
        /// argument, which lets the page match a result to its request.
        /// </summary>
        public string StartProcessing(string data)
        {
            ToggleMouseState();

            var procedureIds = JsonConvert.DeserializeObject<List<Guid>>(data);

            var task = Task.Run(() => _picker.GetLastActionDate(DbConnectionManager.Connection, procedureIds));
            task.ContinueWith((t) =>
            {
                // The continuation runs on a pool thread, so re-enabling the form is marshalled
                // back to the UI thread with BeginInvoke.
                BeginInvoke(new Action(() => ToggleMouseState(false)));
                // Success needs a non-faulted task and a result other than default(DateTime); the
                // && short-circuit keeps t.Result from being read on a faulted task, where it
                // would throw.
                if (t.IsFaulted == false && t.Result != default(DateTime))
                {
                    InvokeScriptSafe(StringTable.CIg(), t.Id.ToString(), t.Result.ToString());
                    return;
                }
                InvokeScriptSafe(StringTable.CIG(), t.Id.ToString());
            });
            return task.Id.ToString();
        }


        /// <summary>
        /// Вызывается из JS: загружает записи по выбранным параметрам и закрывает форму
        /// </summary>
        public void LoadRecords(string data)
        {
            var request = JsonConvert.DeserializeObject<ReportRequest>(data);
            _records = _picker.FilterRecipients(request);

            var count = _records.Count();
            // With no records the method returns before setting DialogResult, so the dialog stays
            // open for new parameters.
            if (count == 0)
            {
                ShowMessage(NoRecordsMessage);
                return;
            }

            if (count >= MaxRecords)
            {
                ShowMessage(_tooManyRecordsMessage);
            }

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        // показать информационное сообщение
        private void ShowMessage(string message)
        {
            // Fire-and-forget: LoadRecords does not wait for the message, and exceptions from the
            // picker do not reach it.
            Task.Run(() => _picker.ShowMessage(message));
        }

        public void CancelDialog()
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        private void ToggleMouseState(bool blocked = true)
        {
            if (this != null)
            {
                if (blocked)
                {
                    Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    Enabled = false;
                    return;
                }
                Cursor = System.Windows.Forms.Cursors.Default;
                Enabled = true;
            }
        }

        #endregion

        #region Log
        /// <summary>
        /// Используется для работы с потоками, потому что JS работает только с
        /// браузерными потоками. Браузерные потоки работают только с UI-потоками, а 
        /// сформировать отчет в UI-потоке нельзя, потому что тогда интерфейс будет
        /// заблокирован, а это недопустимо.
        /// </summary>
        public void InvokeScriptSafe(string functionName, params object[] args)
        {
            // Forwards only calls made off the UI thread on a live form; a call already on the UI
            // thread runs no script.
            if (IsDisposed == false && InvokeRequired)
            {
                BeginInvoke(new ScriptCallback(ExecuteScript), functionName, args);
            }
        }

        private void ExecuteScript(string functionName, params object[] args)
        {
            // Each argument becomes a string; they are joined with ", " and enclosed between two
            // copies of StringTable.Kn(), so for args 7 and done the middle part is 7, done.
            var arguments = StringTable.Kn() + string.Join(", ", args.Select(arg => arg.ToString())) + StringTable.Kn();

            // Every call goes through the page's PushLogExecQueue, with functionName inserted
            // unquoted as the first argument and the enclosed argument text as the second; it is
            // dropped if the browser has no handle yet.
            var executeURL = string.Format("PushLogExecQueue({0}, {1});", functionName, arguments);
            if (webBrowser.IsHandleCreated)
            {
                webBrowser.InvokeScript(executeURL);
            }
        }

        private delegate void ScriptCallback(string functionName, params object[] args);
        #endregion



        /// <summary>
        /// Освобождение ресурсов ресурсы экземпляра
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Инициализация формы Инициализация компонентов
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.IsAvailableBrowserWarnMessages = false;
            this.webBrowser.IsAvailableConsoleMessages = true;
            this.webBrowser.IsAvailableRuntimeErrorMessages = true;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(735, 811);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.UserAgent = StringTable.ao();
            // 
            // PropertyExportForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(735, 811);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PropertyExportForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Настройка источника сведений";
            this.Load += new System.EventHandler(this.ExportReportForm_Load);
            this.ResumeLayout(false);
        }
    }
}
