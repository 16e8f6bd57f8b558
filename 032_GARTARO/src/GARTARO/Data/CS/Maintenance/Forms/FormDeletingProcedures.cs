/*
 * Shows a modal dialog that hosts a web page in a WebView2 container and lets that page list
 * procedures for deletion and choose which ones are selected. The page calls the public methods
 * through the scripting object. Each call returns a task id at once, runs its work on a background
 * task under one shared lock, and later reports back by calling window.externalObj.success or fail
 * with that id. Selections are kept in a working dictionary seeded from the constructor argument.
 * SaveAndClose publishes it through DeletingProcedures with DialogResult.OK, while Cancel leaves
 * DeletingProcedures as it was.
 */
using System;
using System.Windows.Forms;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces.BrowsersExternal.Maintenance;
using GARTARO.WebView2Adapter;
using log4net;
using Newtonsoft.Json;
using GARTARO.Data.CS.Maintenance.Models;
using GARTARO.Data.CS.Maintenance.BO;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Linq;
using DataAccess;
using AccountCreation;

namespace GARTARO.Data.CS.Maintenance.Forms
{
    /// <summary>
    /// Makes the form usable as the script-facing object that FormLoad assigns to the browser.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormDeletingProcedures : Form, IDeletingProceduresExternal
    {

        #region Поля и свойства
        private const bool IS_DEBUG = true;

        private MaintenanceBO _bo;

        /// <summary>
        /// Stays null until SaveAndClose runs, so a caller should read it only after a result of
        /// OK.
        /// </summary>
        private Dictionary<Guid, bool> _deletingProcedures;
        public Dictionary<Guid, bool> DeletingProcedures 
        {
            get { return _deletingProcedures; }
            private set { _deletingProcedures = value; }
        }

        /// <summary>
        /// Working map from procedure id to selected flag. Background tasks read and change it only
        /// inside _lockIsSelected.
        /// </summary>
        private Dictionary<Guid, bool> _deletingProceduresTmp = new Dictionary<Guid, bool>();

        /// <summary>
        /// Copied into every list filter as ManagerId, so the page cannot choose the manager
        /// itself.
        /// </summary>
        private Guid? _managerId;
        
        private object _lockIsSelected = new object();

        private ILog _log = LogManager.GetLogger(typeof(FormDeletingProcedures));


        #endregion

        #region Конструктор
        public FormDeletingProcedures(MaintenanceBO bo, Guid? managerId, Dictionary<Guid, bool>  deletingProcedures)
        {
            InitializeComponent();
            _bo = bo;
            _managerId = managerId;

            // Entries are copied one by one, so edits in this dialog never reach the caller's
            // dictionary. A null argument simply starts with an empty map.
            if (deletingProcedures != null)
            {
                foreach (var key in deletingProcedures.Keys)
                {
                    _deletingProceduresTmp.Add(key, deletingProcedures[key]);
                }
            }
            

        }

        #endregion

        private void FormLoad(object sender, EventArgs e)
        {
            // Assigned before navigation, so the page can reach these methods as soon as it loads.
            webBrowser.ObjectForScriptng = this;
            Uri url = new Uri(PathHelper.MaintenanceIndex);
            webBrowser.Navigate(url.ToString() + "?page=deleteProcedures");
        }


        #region FormDeletingProcedures
        /// <summary>
        /// Returns only a task id. The serialized page of procedures arrives later through the
        /// success callback with the same id.
        /// </summary>
        public string GetViewContent(string procedureQueryJson)
        {
            Guid id = Guid.NewGuid();
            Task.Run(() =>
            {
                lock (_lockIsSelected)
                {
                    var query = JsonConvert.DeserializeObject<DeleteProcedureViewQuery>(procedureQueryJson);
                    var filter = ConverterFilter(query);
                    var querPr = _bo.GetProceduresForDelete(filter);
                    foreach (var pr in querPr.Data)
                    {
                        // A procedure seen for the first time defaults to selected. For example,
                        // an unseen id X is stored as true, and a stored false for Y is kept and
                        // sent back as false.
                        if (!_deletingProceduresTmp.ContainsKey(pr.ManProcId))
                        {
                            _deletingProceduresTmp.Add(pr.ManProcId, true);
                        }
                        pr.Selected = _deletingProceduresTmp[pr.ManProcId];
                    } 
                    return JsonConvert.SerializeObject(querPr);
                }
            }).ContinueWith(task => { OnTaskResult(id, task, "Произошла ошибка при получении списка процедур на удаление."); });
            return id.ToString();
        }

        /// <summary>
        /// Enum.Parse ignores case, but a null or unknown sort string throws. The GetViewContent
        /// task then faults and the page receives the fail callback.
        /// </summary>
        private ProcedureListQuery ConverterFilter(DeleteProcedureViewQuery procedure)
        {
            var filter = new ProcedureListQuery();
            filter.Offset = procedure.Offset;
            filter.Limit = procedure.Limit;
            filter.ManagerId = _managerId;
            filter.SortProcedureName = (SortDirection)Enum.Parse(typeof(SortDirection), procedure.SortProcedureName, true);
            filter.SortProcedureStartDate = (SortDirection)Enum.Parse(typeof(SortDirection), procedure.SortProcedureStartDate, true);
            filter.SortAmaProcedureCloseDate = (SortDirection)Enum.Parse(typeof(SortDirection), procedure.SortAmaProcedureCloseDate, true);
            filter.SortAmaProcedureSwitchDate = (SortDirection)Enum.Parse(typeof(SortDirection), procedure.SortAmaProcedureSwitchDate, true);
            // When all four directions are None, the list falls back to sorting by name in
            // ascending order.
            if (new SortDirection[]
            {
                    filter.SortProcedureName,
                    filter.SortProcedureStartDate,
                    filter.SortAmaProcedureCloseDate,
                    filter.SortAmaProcedureSwitchDate,
            }.All(t => t == SortDirection.None))
            {
                filter.SortProcedureName = SortDirection.Ascending;
            };
            return filter;
        }

        /// <summary>
        /// Merges the posted id-to-flag map into the working map and adds any ids that are not yet
        /// known. Exceptions are caught inside the task, so on bad JSON the page gets success with
        /// false rather than fail.
        /// </summary>
        public string SetSelected(string selectedDataJson)
        {
            Guid id = Guid.NewGuid();
            Task.Run(() =>
            {
                lock (_lockIsSelected)
                {
                    try
                    {
                        var deleteProcedure = JsonConvert.DeserializeObject<Dictionary<Guid, bool>>(selectedDataJson);
                        foreach (var key in deleteProcedure.Keys.ToList())
                        {
                            _deletingProceduresTmp[key] = deleteProcedure[key];
                        }
                        return true;
                    }
                    catch (Exception ex)
                    {
                        _log.Error("Произошла ошибка при изменении настроек выбранных процедур для удаления на форме оптимизации БД.", ex);
                        AlertException("", ex);
                        return false;
                    }
                }
            }).ContinueWith(task => { OnTaskResult(id, task); });
            return id.ToString();
        }

        /// <summary>
        /// Changes only ids already loaded or posted. Procedures never shown on the page are not
        /// added.
        /// </summary>
        public string SetSelectedAll(bool isSelected)
        {
            Guid id = Guid.NewGuid();
            Task.Run(() =>
            {
                lock (_lockIsSelected)
                {
                    foreach (var key in _deletingProceduresTmp.Keys.ToList())
                    {
                        _deletingProceduresTmp[key] = isSelected;
                    }
                    return true;
                }
            }).ContinueWith(task => { OnTaskResult(id, task); });
            return id.ToString();
        }

        public void SaveAndClose()
        {
            // Hands over the working dictionary itself, not a copy.
            DeletingProcedures = _deletingProceduresTmp;
            this.DialogResult = DialogResult.OK;
            Close();
        }

        public void Cancel()
        {
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        #endregion

        #region Support
        private void OnTaskResult<T>(Guid taskId, Task<T> task, string message = null)
        {
            OnTaskResult(taskId.ToString(), task, message);
        }

        /// <summary>
        /// For a faulted task, the message falls back to the inner exception text; the error is
        /// shown, logged and sent to fail. Otherwise task.Result is sent to success.
        /// </summary>
        private void OnTaskResult<T>(string taskId, Task<T> task, string message = null)
        {
            if (task.IsFaulted)
            {
                if (string.IsNullOrEmpty(message))
                    message = task.Exception.InnerException.Message;
                AlertException(message, task.Exception.InnerException);
                _log.Error(message, task.Exception.InnerException);
                ScriptExec("window.externalObj.fail", taskId, task.Exception.InnerException.Message);
                return;
            }
            ScriptExec("window.externalObj.success", taskId, task.Result);
        }

        /// <summary>
        /// Marshals to the UI thread, since callers run on background tasks. Invoke blocks until
        /// the alert is dismissed.
        /// </summary>
        private void AlertException(string message, Exception ex)
        {
            this.Invoke(new Action(() => { OBVEVO.Common.CS.AlertCS.Error(this, message, ex); }));
        }

        /// <summary>
        /// Does nothing once the form or the browser has lost its handle or been disposed, so late
        /// task results after Close are dropped instead of calling Invoke on a missing handle.
        /// </summary>
        private void ScriptExec(string funcName, params object[] args)
        {
            if (this.IsDisposed || this.Disposing || !IsHandleCreated) return;
            if (!webBrowser.IsHandleCreated || webBrowser.IsDisposed) return;
            var script = JavascriptCodeHelper.GetJavascriptCode(funcName, args);
            Action<string> action = ScriptExecCore;
            this.Invoke(action, new object[] { script });
        }

        private void ScriptExecCore(string script)
        {
            webBrowser.InvokeScript(script);
        }

        #endregion


        #region Windows Forms Designer generated code
        /// <summary>
        /// Освободить все используемые ресурсы.
        /// </summary>
        /// <param name="disposing">истинно, если управляемый ресурс должен быть удален; иначе ложно.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Требуемый метод для поддержки конструктора — не изменяйте 
        /// содержимое этого метода с помощью редактора кода.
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
            this.webBrowser.IsBuiltInErrorPageEnabled = false;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Margin = new System.Windows.Forms.Padding(0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.ObjectForScriptingName = "external";
            this.webBrowser.Size = new System.Drawing.Size(760, 630);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.UserAgent = "";
            // 
            // FormDeletingProcedures
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(760, 630);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormDeletingProcedures";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Экспорт и удаление процедур";
            this.Load += FormLoad;
            this.ResumeLayout(false);

        }
        #endregion
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Designer-created host; ObjectForScriptingName "external" is the name under which the
        /// page sees this form.
        /// </summary>
        private UCWebView2Container webBrowser;

    }
}
