using GARTARO.ReportPreviewPersonal.Models.ValidationReport;
using GARTARO.WebView2Adapter;
using OBVEVO.WebForms.Helpers;
using Newtonsoft.Json;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GARTARO.ReportPreviewPersonal.Forms
{
    /// <summary>
    /// The form of displaying information about the missing data in the report
    /// </summary>
    [ComVisible(true)]
    public class FormValidationReportInfo : Form
    {
        private const string ValidationReportInfoPage = @"validationReportInfo.index.html";
        private ValidationReportModel _validationModel;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private UCWebView2Container ucWV2Container;

        /// <summary>
        /// Called from the page through the scripting object "external". It serializes the current
        /// model, which before any choice is the one passed to the constructor.
        /// </summary>
        public string GetData() => JsonConvert.SerializeObject(GetValidationModel);

        public string GetSettings() => JsonConvert.SerializeObject(FormSettings);

        /// <summary>
        /// The page's JSON replaces the whole model, so any field the page leaves out falls back to
        /// its default value.
        /// </summary>
        public void BtnClick(string json)
        {
            _validationModel = JsonConvert.DeserializeObject<ValidationReportModel>(json);
            // The result is set before Close so the caller sees OK. The closing handler then runs
            // and sets OK again.
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Result of user's interaction with the form
        /// </summary>
        public ValidationReportModel GetValidationModel => _validationModel;

        /// <summary>
        /// Customization of form after it's load
        /// </summary>
        public FormValidationReportInfoSetting FormSettings = new FormValidationReportInfoSetting();
        private FormValidationReportInfo()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Create form with validation info
        /// </summary>
        /// <param name="validationModel">Data model for reporting</param>
        /// <param name="setting">Customization of form after it's load</param>
        public FormValidationReportInfo(ValidationReportModel validationModel, FormValidationReportInfoSetting setting = null) : this()
        {
            _validationModel = validationModel;
            // A null setting keeps the defaults, with both flags false and every control shown.
            if (setting != null)
            {
                FormSettings = setting;
            }
        }

        /// <summary>
        /// Summary of the procedure for the report
        /// </summary>
        private string GetHeaderText() => 
            Text + ", " + GetValidationModel.DebtorShortName + ", " + GetValidationModel.ProcedureShortName;

        /// <summary>
        /// Limits the size of the window to the working area of the display it is shown on
        /// </summary>
        private void CorrectFormSize()
        {
            // WorkingArea excludes the taskbar, so the window is shrunk to fit the visible area of
            // its own display.
            var workArea = Screen.FromControl(this).WorkingArea;
            var newHeight = Size.Height;
            var newWidth = Size.Width;
            if (newHeight > workArea.Height)
            {
                newHeight = workArea.Height;
            }

            if (newWidth > workArea.Width)
            {
                newWidth = workArea.Width;
            }

            Size = new System.Drawing.Size(newWidth, newHeight);
        }

        /// <summary>
        /// The size is fixed first, then the caption is set. The scripting object is assigned
        /// before Navigate so the page can call GetData as soon as it loads.
        /// </summary>
        private void frmItemRightsSuitabilityConfirm_Load(object sender, EventArgs e)
        {
            CorrectFormSize();

            Text = GetHeaderText();

            ucWV2Container.ObjectForScriptng = this;
            ucWV2Container.Navigate(PathHelper.GetPath(ValidationReportInfoPage));
        }

        /// <summary>
        /// Sets the default action when the form is closed without a choice
        /// </summary>
        private void PreventWindowClosing(object sender, FormClosingEventArgs e)
        {
            // This runs on every close, including after BtnClick. A default is applied only when
            // no action was chosen.
            if (GetValidationModel.ValidationReportAction == ValidationReportAction.None)
            {
                // When the cancel button is hidden, closing the window must not cancel saving, so
                // it falls back to skipping the report save.
                GetValidationModel.ValidationReportAction = FormSettings.HideBtnCancelReportSavingProcess
                    ? ValidationReportAction.DontSavingReport
                    : ValidationReportAction.CancelReportSavingProcess;
            }

            // The result is always OK, so callers must read ValidationReportAction rather than
            // DialogResult.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.ucWV2Container = new UCWebView2Container();
            this.SuspendLayout();
            // 
            // ucWV2Container
            // 
            this.ucWV2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ucWV2Container.IsAvailableBrowserWarnMessages = false;
            this.ucWV2Container.IsAvailableConsoleMessages = true;
            this.ucWV2Container.IsAvailableRuntimeErrorMessages = true;
            this.ucWV2Container.IsBuiltInErrorPageEnabled = false;
            this.ucWV2Container.IsWebBrowserContextMenuAvailable = false;
            this.ucWV2Container.Location = new System.Drawing.Point(0, 0);
            this.ucWV2Container.Name = "ucWV2Container";
            this.ucWV2Container.ObjectForScriptingName = "external";
            this.ucWV2Container.Size = new System.Drawing.Size(664, 661);
            this.ucWV2Container.TabIndex = 0;
            this.ucWV2Container.UserAgent = "";
            // 
            // FormValidationReportInfo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(664, 661);
            this.Controls.Add(this.ucWV2Container);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormValidationReportInfo";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Перечень недостающих сведений в Отчете";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PreventWindowClosing);
            this.Load += new System.EventHandler(this.frmItemRightsSuitabilityConfirm_Load);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Settings for customizing the look and behavior of the form
        /// </summary>
        public class FormValidationReportInfoSetting
        {
            [JsonProperty("hideRememberChoice")]
            public bool HideRememberChoice;

            [JsonProperty("hideBtnCancelReportSavingProcess")]
            public bool HideBtnCancelReportSavingProcess;
        }
    }
}
