/*
 * Hosts a WebView2 page that edits the extra delivery details of one MailInfo and hands an edited
 * copy back to the caller. The form registers itself as the script host object "external". The
 * page pulls the source record as JSON through GetViewContent, pushes edits through SaveChanges,
 * and ends the dialog with CloseForm. CloseForm's DialogResult depends on whether SaveChanges ever
 * produced a ResultMailInfo. Every script-facing method returns a Task run on the thread pool, and
 * ShowError and CloseForm marshal back to the UI thread with Invoke.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;
using MIRENOR.API.Enums;
using MIRENOR.App.Domain;
using MIRENOR.App.Helpers;

namespace MIRENOR.App.Forms.MailAdditionalProps
{
    /// <summary>
    /// Lets WebView2 expose this instance to page script through AddHostObjectToScript.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormMailAdditionalProps : Form, IExternalMailAdditionalProps
    {
        private string _cacheDir;
        private readonly string _indexHtmlPath;

        /// <summary>
        /// The record shown on the page. It is only serialized, never changed here; edits arrive as
        /// a separate object in ResultMailInfo.
        /// </summary>
        private MailInfo _source = null;

        private System.ComponentModel.IContainer components = null;
        private Microsoft.Web.WebView2.WinForms.WebView2 webBrowser;

        /// <summary>
        /// Stays null until SaveChanges deserializes successfully. CloseForm turns null into Cancel
        /// and anything else into OK.
        /// </summary>
        public MailInfo ResultMailInfo { get; set; }

        private log4net.ILog _log = log4net.LogManager.GetLogger(typeof(FormMailAdditionalProps));

        public FormMailAdditionalProps(MailInfo mailInfo)
        {
            _source = mailInfo;

            InitializeComponent();
            _indexHtmlPath = System.IO.Path.Combine(Settings.WebFormRootHtmlPath, @"mirenor.app\index.html");
        }

        private async void FormMailAdditionalProps_Load(object sender, EventArgs e)
        {
            // Each form instance gets its own browser cache folder.
            _cacheDir = WebBrowserHelper.GetNewFormCachePath();
            // Must complete before CoreWebView2 is used below, because it is not available until
            // initialization finishes.
            await WebBrowserHelper.InitWebBrowser(webBrowser, _cacheDir);
            WebBrowserHelper.HidePdfButtons(webBrowser);
            webBrowser.CoreWebView2.AddHostObjectToScript("external", this);
            // The file path is first turned into a file URI, then the query string picks which
            // page of the shared index.html to show.
            webBrowser.Source = new Uri( new Uri( _indexHtmlPath ).ToString() + "?page=mail_additional_props" );
        }

        // Получить JSON с информацией о письме, которое редактируется на форме.
        public System.Threading.Tasks.Task<string> GetViewContent()
        {
            return System.Threading.Tasks.Task.Run<string>(() =>
            {
                if (_source != null)
                {
                    return JsonConvert.SerializeObject(_source);
                }
                // The page receives null when the form was built without a record.
                return null;
            });
        }

        // Запросить сохранение изменений на форме.
        public System.Threading.Tasks.Task<bool> SaveChanges(string mailInfoJson)
        {
            return System.Threading.Tasks.Task.Run<bool>(() =>
            {
                try
                {
                    // A JSON text of "null" deserializes to null without throwing, so this returns
                    // true while CloseForm would still report Cancel.
                    ResultMailInfo = JsonConvert.DeserializeObject<MailInfo>(mailInfoJson);
                    return true;
                }
                catch (Exception ex)
                {
                    // ResultMailInfo keeps whatever an earlier successful call stored, because the
                    // assignment above never ran.
                    _log.ErrorFormat("Произошла ошибка при десериализации данных письма. JSON: {0}." + "\r\n" + "{1}", mailInfoJson, ex);
                    AlertInvoker.Error(this, "Произошла ошибка при десериализации данных письма.");
                }
                return false;
            });
        }

        public System.Threading.Tasks.Task ShowError(string message)
        {
            return System.Threading.Tasks.Task.Run(() =>
            {
                // The alert and the log call run on the UI thread, because the surrounding task is
                // on a pool thread.
                Invoke(new Action(() =>
                {
                    AlertHelper.Error(this, $"Произошла ошибка на форме списка писем: \"{message}\".");
                    _log.Error(message);
                }));
            });
        }

        // Закрыть окно формы без проверки.
        public System.Threading.Tasks.Task CloseForm()
        {
            return System.Threading.Tasks.Task.Run(() =>
            {
                Invoke(new Action(() =>
                {
                    // Saving at least once before closing is what makes the caller see OK.
                    DialogResult = ResultMailInfo == null ? DialogResult.Cancel : DialogResult.OK;
                    Close();
                }));
            });
        }

        public System.Threading.Tasks.Task ShowWarning(string message)
        {
            return System.Threading.Tasks.Task.Run(() =>
            {
                // Unlike ShowError, this calls AlertInvoker straight from the worker thread,
                // passing the form as owner.
                AlertInvoker.Warning(this, message);
            });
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
            this.webBrowser = new Microsoft.Web.WebView2.WinForms.WebView2();
            ((System.ComponentModel.ISupportInitialize)(this.webBrowser)).BeginInit();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.AllowExternalDrop = true;
            this.webBrowser.CreationProperties = null;
            this.webBrowser.DefaultBackgroundColor = System.Drawing.Color.White;
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(684, 511);
            this.webBrowser.TabIndex = 1;
            this.webBrowser.ZoomFactor = 1D;
            // 
            // FormMailAdditionalProps
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(684, 511);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(700, 550);
            this.Name = "FormMailAdditionalProps";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Дополнительные сведения для отправки письма";
            this.Load += new System.EventHandler(this.FormMailAdditionalProps_Load);
            ((System.ComponentModel.ISupportInitialize)(this.webBrowser)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
