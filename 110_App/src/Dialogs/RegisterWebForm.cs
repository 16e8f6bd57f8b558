/*
 * Modal dialog hosting a browser page over the list of procedures for the register. It hands
 * itself to the browser control as its scripting object and serves the current list as JSON.
 * LoadEntries replaces the list from a search request, and StartSearch opens the publication
 * editor for one procedure. The last request and list stay in fields and are reused when the
 * editor opens, so the search run before StartSearch decides both the defaults and the package
 * list.
 */
using GARTARO.WebView2Adapter;
using App.Resources;
using Bankruptcy.Core;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Dialogs
{
    [ComVisible(true)]
    public class RegisterWebForm : Form
    {
        /// <summary>
        /// Guid given to the constructor and passed as the editor's aOtherId.
        /// </summary>
        private Guid OwnerID;
        /// <summary>
        /// Procedure id from the last valid StartSearch call, read when the queued editor opens.
        /// </summary>
        private Guid NewID;
        private List<ProcedureDetail> bankruptMessages;

        private static readonly ILog _logger = LogManager.GetLogger(typeof(RegisterWebForm));

        private BackgroundWorker backgroundWorker1;

        /// <summary>
        /// Last request from LoadEntries; null until the page sends one.
        /// </summary>
        private SearchRequest massProps;
        private const string htmlFileName = "kommersantRegister.index.html";

        private IContainer components;
        private UCWebView2Container webBrowser;

        public string SerializeEntries()
        {
            return (JsonConvert.SerializeObject(bankruptMessages));
        }

        public string LoadEntries(string sJSON)
        {
            massProps = JsonConvert.DeserializeObject<SearchRequest>(sJSON);
            bankruptMessages = RegisterManager.GetRegisterEntries(massProps);

            return (JsonConvert.SerializeObject(bankruptMessages));
        }

        public void Cancel()
        {
            // Setting DialogResult on a modal form closes it.
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
        }

        /// <summary>
        /// Returns an empty string for an unparsable id. Otherwise it returns a new request id at
        /// once, which is later used to report success or failure for this call.
        /// </summary>
        public string StartSearch(string sNewID)
        {
            if (Guid.TryParse(sNewID, out NewID))
            {
                Guid gNewID;
                gNewID = Guid.NewGuid();
                backgroundWorker1 = new BackgroundWorker();

                backgroundWorker1.DoWork
                    += new DoWorkEventHandler(
                    delegate (object o, DoWorkEventArgs args)
                    {
                        var id = (Guid)args.Argument;

                        try
                        {
                            // The worker only posts back to the UI thread, so the modal editor
                            // opens after StartSearch has returned its id.
                            BeginInvoke(new MethodInvoker(() =>
                            {
                                try
                                {
                                    RegisterManager.SetCurrentRegister(massProps);

                                    PublicationRecord bankruptProps = RegisterManager.OpenPublicationEditor(NewID, OwnerID, bankruptMessages, this, false);
                                    // A null result from a cancelled editor or a missing record is
                                    // sent as the JSON text "null".
                                    webBrowser.InvokeExternalObjectSuccess(id, JsonConvert.SerializeObject(bankruptProps));
                                }
                                catch (Exception uiEx)
                                {
                                    _logger.Error("при загрузке реквизитов объявления произошла ошибка", uiEx);
                                    webBrowser.InvokeExternalObjectFail(id, uiEx.Message);
                                }
                            }));
                        }
                        catch (Exception ex)
                        {
                            // Reached when posting the callback itself fails; the failure is still
                            // reported on the UI thread.
                            BeginInvoke(new MethodInvoker(() =>
                            {
                                _logger.Error("при загрузке реквизитов объявления произошла ошибка", ex);
                                webBrowser.InvokeExternalObjectFail(id, ex.Message);
                            }));
                        }
                    });

                backgroundWorker1.RunWorkerAsync(gNewID);
                return gNewID.ToString();
            }
            else
                return string.Empty;
        }

        public RegisterWebForm(Guid aNewID, List<ProcedureDetail> aSimpleMessages)
        {
            OwnerID = aNewID;
            bankruptMessages = aSimpleMessages;
            InitializeComponent();
        }

        private void OnPaintForm(object sender, EventArgs e)
        {
            webBrowser.ObjectForScriptng = this;

            webBrowser.Navigate(AppPaths.CombineWithBase(htmlFileName));

            // Clamps the form to the owner's screen working area; without an owner, the size set
            // in InitializeComponent stays.
            NormalizeFormAppearance();
        }

        private void NormalizeFormAppearance()
        {
            if (this.Owner != null)
            {
                var owner_screen = Screen.FromControl(this.Owner);
                var owner_screen_bounds = owner_screen.WorkingArea;
                var form_width = this.Size.Width;
                var form_height = this.Size.Height;

                if (form_height > owner_screen_bounds.Height)
                {
                    form_height = owner_screen_bounds.Height;
                }

                if (form_width > owner_screen_bounds.Width)
                {
                    form_width = owner_screen_bounds.Width;
                }

                this.Size = new Size(form_width, form_height);
            }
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
            this.webBrowser = new UCWebView2Container();
            this.SuspendLayout();
            this.webBrowser.Dock = DockStyle.Fill;
            this.webBrowser.IsAvailableBrowserWarnMessages = false;
            this.webBrowser.IsAvailableConsoleMessages = true;
            this.webBrowser.IsAvailableRuntimeErrorMessages = true;
            this.webBrowser.IsWebBrowserContextMenuAvailable = false;
            this.webBrowser.Location = new Point(0, 0);
            this.webBrowser.Name = StringTable.CJn();
            this.webBrowser.Size = new Size(1101, 681);
            this.webBrowser.TabIndex = 0;
            this.webBrowser.UserAgent = StringTable.ao();
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new Size(1101, 681);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.ClT();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.Clt();
            this.Load += new EventHandler(this.OnPaintForm);
            this.ResumeLayout(false);
        }
    }
}
