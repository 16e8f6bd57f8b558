/*
 * Shows a modal dialog in which a WebView2-hosted page edits a restructuring-plan content object.
 * The controller adds, updates and deletes measures inside that object as the page asks. Nested
 * dialogs (the measure editor and a yes/no prompt) are started off the script call, which
 * immediately returns an operation id; the outcome is later pushed to the page's success or fail
 * callback tagged with that id. While a nested dialog is open the whole form is disabled and shows
 * a wait cursor. OkForm replaces the content from the page's JSON, sends statistics if anything
 * was filled in, and saves through the controller.
 */
using GARTARO.ReportPreviewPersonal.Report.Controllers;
using GARTARO.WebView2Adapter;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using OBVEVO.WebForms.Helpers;
using System;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.ReportPreviewPersonal.Report.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormRestructuringPlanInfo : Form
    {
        private const string indexHtmlPath = "restructuringPlanInfo.index.html";

        /// <summary>
        /// Shared state: mutated in place by the controller's AddOrUpdateMeasure and DeleteMeasure,
        /// replaced as a whole by OkForm, and exposed through GetRestructuringPlanContent.
        /// </summary>
        private RestructuringPlanContent _content;
        
        private RestructuringPlanController _controller;

        private System.ComponentModel.IContainer components;

        private UCWebView2Container webViewContainer;

        public RestructuringPlanContent GetRestructuringPlanContent => _content;
        
        public FormRestructuringPlanInfo()
        {
            InitializeComponent();
        }

        public FormRestructuringPlanInfo(RestructuringPlanContent content,
            RestructuringPlanController controller)
        {
            _content = content;
            _controller = controller;
            InitializeComponent();
        }

        /// <summary>
        /// Получает информацию о плане реструктуризации
        /// </summary>
        /// <returns>JSON-строка с информацией о плане реструктуризации</returns>
        public string GetContent()
        {
            return JsonConvert.SerializeObject(_content);
        }

        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public void OkForm(string contentJson)
        {
            DialogResult = DialogResult.OK;
            _content = JsonConvert.DeserializeObject<RestructuringPlanContent>(contentJson);
            // Statistics are sent only if there is at least one measure, some OtherInfo text, or a
            // set confirm date. Null Measures makes the first test false, so content with no
            // measures, empty text and a default date is saved without statistics. Saving happens
            // in every case.
            if (_content.Measures?.Count > 0 
                || !string.IsNullOrEmpty(_content.OtherInfo)
                || _content.PlanConfirmDate != default)
            {
                _controller.SendStatisticToDatamart(DMStatisticSections.DMStatisticSection_M_Restructurization_Info);
            }
            _controller.SaveContent(_content);
            Close();
        }

        /// <summary>
        /// Открывает форму создания/изменения меры
        /// </summary>
        /// <param name="measureIdString">Идентификатор меры</param>
        /// <returns>Идентификатор операции для получения результата в формате Guid</returns>
        public string OpenMeasureEditForm(string measureIdString)
        {
            // The form stays disabled until the task's finally block. An id with no matching
            // measure gives a null oldMeasure, so the editor starts a new measure.
            SetControlEnabled(false);
            if (!Guid.TryParse(measureIdString, out var measureId))
                throw new ArgumentException("Неверный идентификатор меры");
            var oldMeasure = _content.Measures?.FirstOrDefault(x => x.Id.Equals(measureId));
            var operationId = Guid.NewGuid();
            // Task.Run lets this method return the operation id to the page first. Invoke then
            // runs the editor dialog on the UI thread, adds its result to the content and reports
            // success under that id.
            Task.Run(() =>
            {
                try
                {
                    this.Invoke(new MethodInvoker(() =>
                    {
                        var newMeasure = RestructuringPlanController.OpenMeasureEditForm(oldMeasure, Owner);
                        AddMeasure(JsonConvert.SerializeObject(newMeasure));
                        webViewContainer.InvokeExternalObjectSuccess(operationId, null);
                    }));
                }
                catch (Exception ex)
                {
                    // The page receives the exception message as a JSON string under the same
                    // operation id.
                    webViewContainer.InvokeExternalObjectFail(operationId, JsonConvert.SerializeObject(ex.Message));
                    throw ex;
                }
                finally
                {
                    // This runs on the pool thread, so SetControlEnabled marshals the re-enable
                    // back to the UI thread.
                    SetControlEnabled(true);
                }
            });
            return operationId.ToString();
        }

        /// <summary>
        /// Показывает сообщение пользователю с альтернативами выбора "Да" и "Нет"
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        /// <returns>Идентификатор операции для получения результата в формате Guid</returns>
        public string ShowAlertYesNo(string message)
        {
            SetControlEnabled(false);
            // The prompt runs on a pool thread, and the task's integer Id, as text, serves as the
            // operation id both for the return value and for the callback.
            var dialogTask = Task.Run(() => RestructuringPlanController.ShowAlertYesNo(message, Owner));
            // The continuation runs off the UI thread, so InvokeScript takes its BeginInvoke path;
            // the yes/no result reaches the page serialized as JSON.
            dialogTask.ContinueWith((task) =>
            {
                SetControlEnabled(true);
                if (!task.IsFaulted)
                {
                    InvokeScript("window.externalObj.success", dialogTask.Id.ToString(), JsonConvert.SerializeObject(task.Result));
                }
                else
                {
                    InvokeScript("window.externalObj.fail", dialogTask.Id.ToString(), JsonConvert.SerializeObject(task.Exception.Message));
                }
            });
            return dialogTask.Id.ToString();
        }

        /// <summary>
        /// Добавляет меру. Обрабатывает меры, созданные в веб форме
        /// </summary>
        /// <param name="measureJson">Мера в формате JSON</param>
        public void AddMeasure(string measureJson)
        {
            var measure = JsonConvert.DeserializeObject<Measure>(measureJson);
            // The controller decides whether the measure is added or replaces one already in
            // _content.
            _controller.AddOrUpdateMeasure(measure, _content);
        }

        /// <summary>
        /// Удаляет меру по идентификатору
        /// </summary>
        /// <param name="measureIdString">Идентификатор меры в формате Guid</param>
        public void DeleteMeasure(string measureIdString)
        {
            // Text that is not a Guid throws ArgumentException before the controller is called.
            if (!Guid.TryParse(measureIdString, out var measureId))
                throw new ArgumentException("Неверный идентификатор меры");
            _controller.DeleteMeasure(measureId, _content);
        }
        
        private void CorrectSizeForm()
        {
            // The form is fitted to the primary screen's working area. MinimumSize is lowered
            // first, because a Height or Width below it would be raised back. For example, a
            // working area 1040 high and a form 1100 high gives Height 1040. The left and top
            // edges are then pushed inside the area, and a form still past the right or bottom
            // edge is pulled back, for example with Top = Bottom − Height.
            if (Screen.PrimaryScreen == null)
                return;
            var workingArea = Screen.PrimaryScreen.WorkingArea;

            if (Height > workingArea.Height)
            {
                var height = workingArea.Height;
                if (MinimumSize.Height > height)
                    MinimumSize = new Size(MinimumSize.Width, height);
                Height = height;
            }
            if (Width > workingArea.Width)
            {
                var width = workingArea.Width;
                if (MinimumSize.Width > width)
                    MinimumSize = new Size(width, MinimumSize.Height);
                Width = width;
            }
            if (Left < workingArea.Left)
                Left = workingArea.Left;
            if (Top < workingArea.Top)
                Top = workingArea.Top;

            if (Right > workingArea.Right)
                Left = workingArea.Right - Width;
            if (Bottom > workingArea.Bottom)
                Top = workingArea.Bottom - Height;
        }
        private void FormOnLoad(object sender, EventArgs e)
        {
            // Order: the scripting object is set, then the size is corrected, then the page is
            // loaded.
            webViewContainer.ObjectForScriptng = this;
            CorrectSizeForm();
            webViewContainer.Navigate(PathHelper.GetPath(indexHtmlPath));
        }

        private void SetControlEnabled(bool enabled)
        {
            // BeginInvoke queues the call without blocking the calling worker thread. Disabling
            // the whole form blocks input while a nested dialog is open.
            if (InvokeRequired)
            {
                BeginInvoke(new MethodInvoker(() => SetControlEnabled(enabled)));
                return;
            }
            var ctrl = this;
            if (ctrl != null)
            {
                ctrl.Cursor = enabled ? Cursors.Default : Cursors.WaitCursor;
                ctrl.Enabled = enabled;
            }
        }

        private delegate void ScriptInvokeHandler(string script, params object[] args);
        public void InvokeScript(string script, params object[] args)
        {
            // The script is posted to the UI thread only when the form is not disposed and the
            // caller is on another thread.
            if (!IsDisposed)
            {
                if (this.InvokeRequired)
                    this.BeginInvoke(new ScriptInvokeHandler(ExecuteScript), new object[] { script, args });
            }
        }

        private void ExecuteScript(string script, params object[] args)
        {
            // Each argument's ToString is wrapped in single quotes. For example, script
            // "window.externalObj.success" with args "7" and "true" gives
            // window.externalObj.success('7', 'true'); and nothing runs if the container has no
            // handle yet.
            var strArs = "'" + string.Join("', '", args.Select(arg => arg.ToString())) + "'";
            var correctScript = $"{script}({strArs});";
            if (webViewContainer.IsHandleCreated)
            {
                webViewContainer.InvokeScript(correctScript);
            }
        }
        
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.webViewContainer = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webViewContainer
            // 
            this.webViewContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webViewContainer.IsAvailableBrowserWarnMessages = false;
            this.webViewContainer.IsAvailableConsoleMessages = true;
            this.webViewContainer.IsAvailableRuntimeErrorMessages = true;
            this.webViewContainer.IsBuiltInErrorPageEnabled = false;
            this.webViewContainer.IsWebBrowserContextMenuAvailable = false;
            this.webViewContainer.Location = new System.Drawing.Point(0, 0);
            this.webViewContainer.Name = "webViewContainer";
            this.webViewContainer.ObjectForScriptingName = "external";
            this.webViewContainer.Size = new System.Drawing.Size(1274, 776);
            this.webViewContainer.TabIndex = 0;
            this.webViewContainer.UserAgent = "";
            // 
            // FormRestructuringPlanInfo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(1274, 776);
            this.Controls.Add(this.webViewContainer);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormRestructuringPlanInfo";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Отчет о результатах исполнения гражданином плана реструктуризации долгов";
            this.Load += new System.EventHandler(this.FormOnLoad);
            this.ResumeLayout(false);
        }
    }
}
