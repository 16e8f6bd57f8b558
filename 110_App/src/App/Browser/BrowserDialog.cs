/*
 * Hosts a local web page in a WebBrowser control and lets the page's script call the dialog's
 * public methods, since the form is COM-visible and set as ObjectForScripting. The page pulls data
 * through GetHeader and GetTrailer and pushes edited sections back through SetHeader. It reports
 * its lifecycle through Close and Flush, which are recorded against the procedure id. The
 * context-menu handler is re-attached after every navigation and detached on disposal, and closing
 * the form first asks the page to run its close script.
 */
using AmaCore;
using App.Calendar2;
using App.Core;
using App.Data4;
using App.Forms2;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataSync;
using Newtonsoft.Json;
using Reports2;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace App.Browser
{
    [ComVisible(true)]
    public partial class BrowserDialog : Form, IHeaderFooter
    {
        /// <summary>
        /// The procedure whose data the page reads and writes. Only the two-argument constructor
        /// sets it, so with the parameterless one it stays Guid.Empty.
        /// </summary>
        private readonly Guid _procedureId;
        private PlanSection[] _items;
        private IContainer components;
        private WebBrowser webBrowser;

        /// <summary>
        /// One shared delegate instance, so the same reference can be removed and re-added. Setting
        /// ReturnValue to false cancels the browser's own context menu, so it appears only over
        /// elements that HtmlFieldFilter accepts.
        /// </summary>
        private readonly HtmlElementEventHandler _contextMenuHandler = (sender, e) =>
        {
            HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(e.ClientMousePosition);
            e.ReturnValue = HtmlFieldFilter.IsRelevantElement(element);
        };

        public PlanSection[] Items
        {
            get { return _items; }
            set { _items = value; }
        }

        public BrowserDialog()
        {
            InitializeComponent();
        }

        public BrowserDialog(Guid procedureId, PlanSection[] items)
        {
            InitializeComponent();
            _procedureId = procedureId;
            Items = items;
            // Exposing the form to script is what makes its public methods reachable from the
            // page. Dropping files onto the control is turned off, and script errors are not shown
            // as dialogs.
            webBrowser.ObjectForScripting = this;
            webBrowser.AllowWebBrowserDrop = false;
            webBrowser.ScriptErrorsSuppressed = true;
            webBrowser.Navigated += OnNavigated;
        }

        private void OnNavigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            HookDocumentEvents();
        }

        /// <summary>
        /// Runs after each navigation. Removing the handler before adding it keeps a single
        /// subscription even when Navigated fires again for the same document.
        /// </summary>
        protected void HookDocumentEvents()
        {
            if (webBrowser.Document != null)
            {
                webBrowser.Document.ContextMenuShowing -= _contextMenuHandler;
                webBrowser.Document.ContextMenuShowing += _contextMenuHandler;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Detaching runs before the base disposal, while the browser control and its document
            // can still be reached.
            UnhookDocumentEvents();
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void UnhookDocumentEvents()
        {
            if (webBrowser == null || webBrowser.IsDisposed)
            {
                return;
            }
            webBrowser.Navigated -= OnNavigated;
            if (webBrowser.Document != null)
            {
                webBrowser.Document.ContextMenuShowing -= _contextMenuHandler;
            }
        }

        public void Open()
        {
            // On a modal dialog, assigning DialogResult closes it; the Escape handling below
            // relies on this.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Loads the procedure, takes its first row and converts its type id to a cost item code.
        /// It sends that code together with the current Items as JSON, and any failure is rethrown
        /// with a localized message wrapping the cause.
        /// </summary>
        public string GetTrailer()
        {
            try
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(_procedureId).Procedures[0];
                return JsonConvert.SerializeObject(new ProcedureRequest
                {
                    ProcedureType = RecordHelper.GetCostItemCode(RecordHelper.FindAssetType(procedure.ProcedureTypeId, null)),
                    Documents = Items
                });
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.BrowserTrailerError(), ex);
            }
        }

        /// <summary>
        /// Replaces Items with the sections parsed from the page, then stores the raw JSON for the
        /// procedure. Items is assigned before storing, so if the store throws, the new sections
        /// stay in memory while the error is rethrown.
        /// </summary>
        public void SetHeader(string json)
        {
            try
            {
                Items = JsonConvert.DeserializeObject<PlanSection[]>(json);
                ProcedureService.UpdateResultText(_procedureId, json, null);
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.BrowserHeaderSaveError(), ex);
            }
        }

        public void SetTrailer(string message)
        {
            MessageDisplay.ShowInformation(this, message);
        }

        /// <summary>
        /// The viewed mark is written before the entries are built for the current time, so it is
        /// recorded even when building fails.
        /// </summary>
        public string GetHeader()
        {
            try
            {
                MarkDocument(DocumentCode.EntriesViewed);
                return JsonConvert.SerializeObject(EntryService.BuildEntries(_procedureId, DateTime.Now));
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.BrowserHeaderError(), ex);
            }
        }

        /// <summary>
        /// Declared with new, so it hides Form.Close. A call through this type, as from script,
        /// only records the closed mark and leaves the window open, while a call through a Form
        /// reference still closes it.
        /// </summary>
        public new void Close()
        {
            MarkDocument(DocumentCode.EntriesClosed);
        }

        public void Flush()
        {
            MarkDocument(DocumentCode.EntriesFlushed);
        }

        private void MarkDocument(DocumentCode code)
        {
            ControlPersonCache.GetInstance().ProcessById(DbConnectionManager.Connection, _procedureId, code, null);
        }

        private void BrowserDialog_Load(object sender, EventArgs e)
        {
            webBrowser.Navigate(AppPaths.BrowserPage());
        }

        /// <summary>
        /// A failure in the page's close script is only shown to the user; the close itself is not
        /// cancelled.
        /// </summary>
        private void BrowserDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                WebBrowserExtensions.CallScript(webBrowser, StringTable.BrowserCloseScript());
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.BrowserCloseError(), ex, null);
            }
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Only a bare Escape is handled here, and returning true stops further processing.
            // Every other key goes to the base handling.
            if (Control.ModifierKeys == Keys.None && keyData == Keys.Escape)
            {
                Open();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        private void InitializeComponent()
        {
            this.webBrowser = new WebBrowser();
            this.SuspendLayout();
            this.webBrowser.Dock = DockStyle.Fill;
            this.webBrowser.Location = new Point(0, 0);
            this.webBrowser.MinimumSize = new Size(20, 20);
            this.webBrowser.Name = StringTable.WebBrowserControlName();
            this.webBrowser.Size = new Size(949, 611);
            this.webBrowser.TabIndex = 0;
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(949, 611);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.BrowserDialogName();
            this.ShowIcon = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = StringTable.BrowserDialogTitle();
            this.FormClosing += new FormClosingEventHandler(this.BrowserDialog_FormClosing);
            this.Load += new EventHandler(this.BrowserDialog_Load);
            this.ResumeLayout(false);
        }
    }
}
