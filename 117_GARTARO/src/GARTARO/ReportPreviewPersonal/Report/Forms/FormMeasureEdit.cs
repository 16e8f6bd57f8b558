/*
 * Shows a modal dialog in which a WebView2-hosted page edits a single Measure. The page reads the
 * measure as JSON from GetModel and ends the dialog with either OkForm, passing the edited JSON,
 * or CloseForm. On OK the edited fields are copied into the instance held by the form, which gets
 * a new Guid if it had none, and the opener reads the result from GetMeasure.
 */
using GARTARO.WebView2Adapter;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using OBVEVO.WebForms.Helpers;
using System;
using System.Windows.Forms;

namespace GARTARO.ReportPreviewPersonal.Report.Forms
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormMeasureEdit : Form
    {
        private const string indexHtmlPath = "measureEdit.index.html";

        /// <summary>
        /// Returns the instance passed to the constructor, or the new one made in its place, edited
        /// in place on OK; Cancel leaves it unchanged.
        /// </summary>
        public Measure GetMeasure => _measure;

        private Measure _measure;

        private System.ComponentModel.IContainer components;

        private UCWebView2Container webView2Container;

        public FormMeasureEdit()
        {
            InitializeComponent();
        }

        public FormMeasureEdit(Measure measure)
        {
            // A null argument becomes an empty Measure, so GetModel and BindValue always have an
            // object to work on.
            _measure = measure ?? new Measure();
            InitializeComponent();
        }

        /// <summary>
        /// Получает модель для веб-формы в формате JSON
        /// </summary>
        /// <returns>Модель для веб-формы в формате JSON</returns>
        public String GetModel()
        {
            return JsonConvert.SerializeObject(_measure);
        }

        public void OkForm(string newMeasureJson)
        {
            var measure = JsonConvert.DeserializeObject<Measure>(newMeasureJson);
            BindValue(measure);

            DialogResult = DialogResult.OK;
            Close();
        }

        public void CloseForm()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void BindValue(Measure measure)
        {
            // A new measure arrives with Guid.Empty and gets a fresh Guid here, so it can later be
            // found by id for update or delete. Only the five fields below are copied; any other
            // field keeps its old value.
            if (_measure.Id == default)
            {
                _measure.Id = Guid.NewGuid();
            }
            _measure.Name = measure.Name;
            _measure.Description = measure.Description;
            _measure.Expanses = measure.Expanses;
            _measure.Deadline = measure.Deadline;
            _measure.Result = measure.Result;
        }
        private void FormOnLoad(object sender, EventArgs e)
        {
            // The scripting object is set before Navigate so the page's "external" object, named
            // in InitializeComponent, exists when the page loads.
            webView2Container.ObjectForScriptng = this;
            webView2Container.Navigate(PathHelper.GetPath(indexHtmlPath));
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
            this.webView2Container = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webView2Container
            // 
            this.webView2Container.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webView2Container.IsAvailableBrowserWarnMessages = false;
            this.webView2Container.IsAvailableConsoleMessages = true;
            this.webView2Container.IsAvailableRuntimeErrorMessages = true;
            this.webView2Container.IsBuiltInErrorPageEnabled = false;
            this.webView2Container.IsWebBrowserContextMenuAvailable = false;
            this.webView2Container.Location = new System.Drawing.Point(0, 0);
            this.webView2Container.Name = "webView2Container";
            this.webView2Container.ObjectForScriptingName = "external";
            this.webView2Container.Size = new System.Drawing.Size(800, 510);
            this.webView2Container.TabIndex = 0;
            this.webView2Container.UserAgent = "";
            // 
            // FormMeasureEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(800, 510);
            this.Controls.Add(this.webView2Container);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormMeasureEdit";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Меры, предусмотренные планом реструктуризации";
            this.Load += new System.EventHandler(this.FormOnLoad);
            this.ResumeLayout(false);
        }
    }
}
