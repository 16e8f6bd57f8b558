/*
 * A modal dialog whose UI is an HTML page hosted in a WebView2 container; the page calls this
 * COM-visible form's public methods as its script object. GetData gives the page the procedure
 * list and a default period of the last seven days as JSON. GetEarliestDate looks up a date on a
 * pool thread and answers later through window.externalObj success/fail callbacks keyed by task
 * id. OkForm filters logs through the controller, stores them for Logs, and closes with OK when
 * any rows remain. Only the constructor taking a controller sets the controller these methods rely
 * on.
 */
using GARTARO.Data.CS.Documents.ExportExcel;
using GARTARO.Data.CS.UserActionLog.Controllers;
using GARTARO.Data.CS.UserActionLog.Models;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using static OBVEVO.Data.LogsDS;
using OBVEVO.WebForms.Helpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;


namespace GARTARO.Data.CS.UserActionLog.Forms
{
    [ComVisible(true)]
    public partial class FormExportProps : Form
    {
        private const string htmlFileName = "exportProps.index.html";
        /// <summary>
        /// At 10,000 rows or more, OkForm warns that the export will be split into several .xlsx
        /// files.
        /// </summary>
        public const int LOGS_LIMIT = 10000;
        private string warningText = $"Количество экспортируемых данных превышает {LOGS_LIMIT} строк, поэтому будет создано два или более файлов в формате .xlsx.";
        private const string emptyLogs = "В указанном периоде отсутствуют записи";

        private UserActionLogController controller;
        private IEnumerable<LogsRow> logs;
        /// <summary>
        /// The deferred query stored by OkForm, or null before OkForm runs.
        /// </summary>
        public IEnumerable<LogsRow> Logs => logs;

        public FormExportProps()
        {
            InitializeComponent();
        }

        public FormExportProps(UserActionLogController controller)
        {
            InitializeComponent();
            this.controller = controller;
        }

        private void FormExportProps_Load(object sender, EventArgs e)
        {
            // The form is registered as the page's script object before navigation, so the page
            // can call these public methods.
            ucWebView2Container.ObjectForScriptng = this;
            ucWebView2Container.Navigate(PathHelper.GetPath(htmlFileName));
        }

        public string GetData()
        {
            List<ProcedureInfoModel> procedures = controller.GetProcedures(DB.g_Connection);
            ExportExcelModel exportModel = new ExportExcelModel
            {
                ExportType = "all",
                ForAllTime = false,
                ProcedureList = procedures
            };
            // Dates are formatted with the current culture's short date pattern.
            exportModel.PeriodStartDate = DateTime.Now.AddDays(-7).ToShortDateString();
            exportModel.PeriodFinishDate = DateTime.Now.ToShortDateString();
            exportModel.ShowINN = true;
            return JsonConvert.SerializeObject(exportModel, Formatting.Indented);
        }

        public string GetEarliestDate(string procedureGuidsListJson)
        {
            // Shows a wait cursor and disables the form until the continuation restores them.
            ChangeCursorWhileLoading(Cursors.WaitCursor, false);

            List<Guid> procedureGuids = JsonConvert.DeserializeObject<List<Guid>>(procedureGuidsListJson);

            // The lookup runs on a pool thread, and the task id is returned at once so the page
            // can match the later success or fail call to this request.
            Task<DateTime> task = Task.Run(() => controller.GetEarliestLogDate(DB.g_Connection, procedureGuids));
            task.ContinueWith(
                t => {
                    // Cursor and Enabled are set on the UI thread, marshalled from this pool thread.
                    if (!IsDisposed)
                    {
                        BeginInvoke(new Action(() => ChangeCursorWhileLoading(Cursors.Default, true)));
                    }
                    if (!t.IsFaulted)
                    {
                        var date = t.Result;
                        // A default DateTime is treated as "no date", and is reported through fail
                        // just like a faulted task.
                        if (date != new DateTime())
                        {
                            InvokeScript("window.externalObj.success", new object[] {
                                t.Id.ToString(),
                                t.Result.ToString()
                            });
                            return;
                        }
                    }
                    InvokeScript("window.externalObj.fail", t.Id.ToString());
                }
            );

            return task.Id.ToString();
        }

        public void OkForm(string json)
        {
            ExportUserActionLogModel resiveModel = JsonConvert.DeserializeObject<ExportUserActionLogModel>(json);
            logs = controller.GetFilteredLogs(resiveModel);
            // Count enumerates the deferred query. With zero rows a warning is shown and the
            // dialog stays open.
            int LogsCount = logs.Count();
            if (LogsCount == 0)
            {
                ShowWarnMessage(emptyLogs);
                return;
            }
                
            // At or above the limit the warning is only informational, and the dialog still closes
            // with OK.
            if (LogsCount >= LOGS_LIMIT)
            {
                ShowWarnMessage(warningText);
            }

            DialogResult = DialogResult.OK;
            Close();
        }

        private void ShowWarnMessage(string message)
        {
            // The alert is raised via Task.Run, so OkForm continues to set the result and close
            // without waiting for it.
            Task.Run(() => controller.ShowWarnMessage(message));
        }

        public void CloseForm()
        {
            // Setting DialogResult on a modally shown form closes it, and OpenForm then returns an
            // empty sequence.
            DialogResult = DialogResult.Cancel;
        }

        private delegate void ScriptCallback(string script, params object[] args);

        private void ChangeCursorWhileLoading(Cursor cursor, bool state)
        {
            if (this != null)
            {
                this.Cursor = cursor;
                this.Enabled = state;
            }
        }
        /// <summary>
        /// Posts the call to the UI thread with BeginInvoke and returns without waiting. It acts
        /// only when called from another thread on a form that isn't disposed.
        /// </summary>
        public void InvokeScript(string script, params object[] args)
        {
            if (!IsDisposed && InvokeRequired)
            {
                BeginInvoke(new ScriptCallback(ExecuteScript), new object[] { script, args });
            }
        }

        private void ExecuteScript(string script, params object[] args)
        {
            // Each argument becomes a single-quoted string, so script "f" with args "5" and "x"
            // yields f('5', 'x');
            var formattedArgs = "'" + string.Join("', '", args.Select((arg) => arg.ToString())) + "'";
            var commandString = $"{script}({formattedArgs});";
            // The script is skipped if the container's window handle hasn't been created yet.
            if (ucWebView2Container.IsHandleCreated)
            {
                ucWebView2Container.InvokeScript(commandString);
            }
        }
    }
}
