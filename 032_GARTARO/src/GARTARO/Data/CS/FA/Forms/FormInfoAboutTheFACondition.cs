/*
 * Shows a WebView2-hosted HTML dialog for the debtor's financial-analysis details and exposes the
 * form to page script, adding an asynchronous book-value request and a guarded close.
 * GetBookValueProperty returns a new callback id at once and starts a BackgroundWorker. The worker
 * calls the controller with the procedure id, and on completion the result goes back to the page
 * through window.externalObj.success with that id. A close that is not OK is cancelled once and
 * handed to the page's closeForm script; the flag set there lets the next close proceed.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.FA;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Model;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.FA.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormInfoAboutTheFACondition : Form
    {
        private const string fileName = @"infoAboutTheAnalysisOfTheFinancialStatusOfDebtor.index.html";
        /// <summary>
        /// Height at 96 DPI, applied when IsFullForm is false; the designer sets 600.
        /// </summary>
        private const int actualHeight = 475;
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(FormInfoAboutTheFACondition));

        /// <summary>
        /// Holds only the most recently started worker; earlier workers keep running and detach
        /// themselves on completion.
        /// </summary>
        private BackgroundWorker _bwGetBookValueProperty;
        private InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel _infoAboutTheAnalysisOfTheFinancialStatusOfDebtor;
        private Guid _manProcId;
        /// <summary>
        /// Set on the first cancelled close so that the close which follows is not cancelled again.
        /// </summary>
        private bool isClosingFormFlag;

        public string GetData()
        {
            return JsonConvert.SerializeObject(GetFAInfo);
        }

        public string GetFormSettings()
        {
            return JsonConvert.SerializeObject(FormSettings);
        }

        public void OkForm(string json)
        {
            _infoAboutTheAnalysisOfTheFinancialStatusOfDebtor = JsonConvert.DeserializeObject<InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel>(json);

            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        public void CloseForm()
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        public string GetBookValueProperty()
        {
            // A fresh id for each call lets the page match each reply to its request when several
            // requests are in flight.
            var callbackId = Guid.NewGuid();
            var formArgs = new BwFormArgs(callbackId, string.Empty, string.Empty, string.Empty);

            _bwGetBookValueProperty = new BackgroundWorker();
            _bwGetBookValueProperty.DoWork += _bwGetBookValueProperty_DoWork;
            _bwGetBookValueProperty.RunWorkerCompleted += _bwGetBookValueProperty_RunWorkerCompleted;
            // RunWorkerAsync returns immediately, so the id reaches the page before any data
            // exists.
            _bwGetBookValueProperty.RunWorkerAsync(formArgs);

            return JsonConvert.SerializeObject(callbackId);
        }

        private void _bwGetBookValueProperty_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                var formArgs = (BwFormArgs)e.Result;

                // Skips the script when the container has no window handle; the result is then
                // dropped.
                if (ucWV2Container.IsHandleCreated)
                {
                    // The id is JSON-serialized, so it arrives as a quoted string inside the
                    // single-quoted argument; Data is inserted as it is: empty, a JSON value or
                    // "error".
                    string script = $"window.externalObj.success('{ JsonConvert.SerializeObject(formArgs.CallbackId) }', '{formArgs.Data}');";
                    ucWV2Container.InvokeScript(script);
                }
            }
            catch (Exception ex)
            {
                Log.Error("Произошла ошибка при получении результата", ex);
            }

            // Detaches the handlers from this worker and clears the field only while it still
            // points to this worker, so a newer request stays tracked.
            var worker = (BackgroundWorker)sender;
            worker.DoWork -= _bwGetBookValueProperty_DoWork;
            worker.RunWorkerCompleted -= _bwGetBookValueProperty_RunWorkerCompleted;
            if (_bwGetBookValueProperty == worker)
                _bwGetBookValueProperty = null;
        }

        private void _bwGetBookValueProperty_DoWork(object sender, DoWorkEventArgs e)
        {
            var formArgs = (BwFormArgs)e.Argument;
            var result = new BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, string.Empty);

            try
            {
                // Runs on the worker thread and passes this form to the controller.
                var fullConfirm = GARTARO.Data.CS.FA.Controllers.InfoAboutTheFAConditionController
                      .GetBookValuePropertyAndShowAlert(_manProcId, this);
                // When there is no value, the page receives an empty string rather than null.
                result.Data = (fullConfirm.HasValue) ? JsonConvert.SerializeObject(fullConfirm.Value) : string.Empty;
                e.Result = result;
            }
            catch (Exception ex)
            {
                Log.Error("Произошла ошибка при выполнении запроса", ex);
                // The marker "error" tells the page that the request failed; the callback id is
                // still returned.
                result.Data = "error";
                e.Result = result;
            }
        }

        public InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel GetFAInfo => _infoAboutTheAnalysisOfTheFinancialStatusOfDebtor;

        public FormInfoAboutTheFAConditionSetting FormSettings = new FormInfoAboutTheFAConditionSetting();

        private FormInfoAboutTheFACondition()
        {
            InitializeComponent();
        }

        public FormInfoAboutTheFACondition(
            Guid manProcId,
            InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel faInfo,
            FormInfoAboutTheFAConditionSetting settings = null)
            : this()
        {
            _manProcId = manProcId;
            _infoAboutTheAnalysisOfTheFinancialStatusOfDebtor = faInfo;

            if (settings != null)
            {
                FormSettings = settings;

                // Without settings, the default IsFullForm false applies, but SetHeightForm is not
                // called.
                if (!FormSettings.IsFullForm)
                {
                    SetHeightForm();
                }
            }
        }

        private void SetHeightForm()
        {
            var newHeight = actualHeight;

            using (var g = CreateGraphics())
            {
                var dpiMonitorSchale = g.DpiX / 96;

                if (dpiMonitorSchale != 1)
                {
                    newHeight = (int)(newHeight * dpiMonitorSchale);
                }
            }

            ClientSize = new Size(ClientSize.Width, newHeight);
        }

        private void FormInfoAboutTheFACondition_Load(object sender, EventArgs e)
        {
            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(fileName));
        }

        private void FormInfoAboutTheFACondition_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (DialogResult != System.Windows.Forms.DialogResult.OK && !isClosingFormFlag)
            {
                // Cancels this close and leaves the decision to the page; a second attempt with
                // the flag set passes through.
                e.Cancel = true;
                isClosingFormFlag = true;
                ucWV2Container.InvokeScript("window.formExternal.closeForm();");
            }
        }

        private IContainer components = null;
        private GARTARO.WebView2Adapter.UCWebView2Container ucWV2Container;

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
            this.ucWV2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.Size = new System.Drawing.Size(784, 451);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormInfoAboutTheFACondition
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(850, 600);
            this.Controls.Add(this.ucWV2Container);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormInfoAboutTheFACondition";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Сведения о проведении анализа финансового состояния должника";
            this.Load += new System.EventHandler(this.FormInfoAboutTheFACondition_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormInfoAboutTheFACondition_FormClosing);
            this.ResumeLayout(false);
        }

        public class FormInfoAboutTheFAConditionSetting
        {
            [JsonProperty("isFullForm")]
            public bool IsFullForm = false;

            [JsonProperty("isRD")]
            public bool IsRD = false;
        }
    }
}
