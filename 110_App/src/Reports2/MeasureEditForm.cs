/*
 * Hosts an edit page in a WebView2 container and exposes the form to its script. The script reads
 * the measure as JSON through SerializeMeasure and finishes through SaveMeasure or Cancel, each of
 * which sets DialogResult and closes. Saved values are copied onto the held instance, which the
 * caller reads back through Measure after the dialog returns.
 */
using GARTARO.WebView2Adapter;
using App.Resources;
using Bankruptcy.Core;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Reports2
{
    [ComVisible(true)]
    public class MeasureEditForm : Form
    {
        private Measure _measure;
        private IContainer components;
        private UCWebView2Container webView;

        public Measure Measure
        {
            get { return _measure; }
        }

        public MeasureEditForm()
        {
            InitializeComponent();
        }

        public MeasureEditForm(Measure measure)
        {
            // A null argument starts a fresh measure, whose empty Id is replaced on its first
            // save.
            _measure = measure ?? new Measure();
            InitializeComponent();
        }

        public string SerializeMeasure()
        {
            return JsonConvert.SerializeObject(_measure);
        }

        public void SaveMeasure(string json)
        {
            Measure edited = JsonConvert.DeserializeObject<Measure>(json);
            ApplyChanges(edited);
            DialogResult = DialogResult.OK;
            Close();
        }

        public void Cancel()
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Copies five fields onto the existing object, so any caller holding the same reference
        /// sees the changes. The Id sent by the page is ignored and the original one is kept.
        /// </summary>
        private void ApplyChanges(Measure edited)
        {
            if (_measure.Id == Guid.Empty)
            {
                _measure.Id = Guid.NewGuid();
            }
            _measure.Name = edited.Name;
            _measure.Description = edited.Description;
            _measure.Expanses = edited.Expanses;
            _measure.Deadline = edited.Deadline;
            _measure.Result = edited.Result;
        }

        private void MeasureEditForm_Load(object sender, EventArgs e)
        {
            // The scripting object is assigned before navigation, so the page can reach it once
            // loaded.
            webView.ObjectForScriptng = this;
            webView.Navigate(AppPaths.CombineWithBase(StringTable.MeasureEditPage()));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.webView = new UCWebView2Container();
            this.SuspendLayout();
            this.webView.Dock = DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = true;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsBuiltInErrorPageEnabled = false;
            this.webView.IsWebBrowserContextMenuAvailable = false;
            this.webView.Location = new Point(0, 0);
            this.webView.Name = StringTable.MeasureWebViewName();
            this.webView.ObjectForScriptingName = StringTable.ScriptingObjectName();
            this.webView.Size = new Size(800, 510);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = StringTable.WebViewUserAgent();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(800, 510);
            this.Controls.Add(this.webView);
            this.Font = new Font(StringTable.DefaultFontName(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.MeasureEditFormName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.MeasureEditFormTitle();
            this.Load += new EventHandler(this.MeasureEditForm_Load);
            this.ResumeLayout(false);
        }
    }
}
