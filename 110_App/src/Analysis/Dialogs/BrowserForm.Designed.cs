/*
 * Designer half of the web dialog. InitializeComponent builds a fixed-size, centred dialog filled
 * by a web view that exposes the form to page script as "external", and wires the Load and
 * FormClosing handlers. The helpers turn cached data into JSON for the page and close the form on
 * the UI thread.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Analysis.Dialogs
{
    public partial class BrowserForm
    {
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
            this.webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            this.SuspendLayout();
            // 
            // webView21
            // 
            this.webView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webView.IsAvailableBrowserWarnMessages = false;
            this.webView.IsAvailableConsoleMessages = false;
            this.webView.IsAvailableRuntimeErrorMessages = true;
            this.webView.IsBuiltInErrorPageEnabled = false;
            this.webView.IsWebBrowserContextMenuAvailable = true;
            this.webView.Location = new System.Drawing.Point(0, 0);
            this.webView.Name = "webView21";
            this.webView.ObjectForScriptingName = "external";
            this.webView.Size = new System.Drawing.Size(604, 451);
            this.webView.TabIndex = 0;
            this.webView.UserAgent = "";
            // 
            // DFTP
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(604, 451);
            this.Controls.Add(this.webView);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DFTP";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Перенос данных";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BrowserForm_FormClosing);
            this.Load += new System.EventHandler(this.BrowserForm_Load);
            this.ResumeLayout(false);
        }

        private string SerializeRecord()
        {
            global::App.Messages.CreditorClaim record = recordCache.GetRecord();
            return Serialize(record);
        }

        private string SerializeProcedureSummary()
        {
            global::App.Messages.ProcedureSummary summary = recordCache.GetSettings();
            string json = Serialize(summary);
            // Wraps the single summary so the page always receives a one-element JSON array, e.g.
            // {"x":1} becomes [{"x":1}].
            return ("[") + (json) + ("]");
        }

        private object CloseForm()
        {
            // Callers run this inside Task.Run, so the close is marshalled to the UI thread; OK is
            // assigned only when a save set saved.
            return Invoke(new Action(() => {
                if (saved)
                {
                    DialogResult = DialogResult.OK;
                }
                Close();
            }));
        }

        private GARTARO.WebView2Adapter.UCWebView2Container webView;
        private IContainer components;
        private global::App.Messages.RecordCache recordCache;
        private bool saved;
    }
}
