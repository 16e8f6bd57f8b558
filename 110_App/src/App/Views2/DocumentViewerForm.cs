/*
 * A fixed-size dialog that hosts a WebBrowser showing a local page and exposes itself to that
 * page's script through ObjectForScripting. The page pulls JSON from the form: default attached
 * documents, or the procedure type together with the collected documents. It pushes the edited
 * document list back, which the form keeps and saves for the procedure. It also triggers action
 * codes that are recorded for the procedure. After every navigation, the browser's context menu is
 * limited to elements that HtmlFieldFilter accepts.
 */
using GARTARO.Data.CS.ManagerProcedure.Report.DataCollect;
using AmaCore;
using App.Calendar2;
using App.Core;
using App.Data4;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataSync;
using Newtonsoft.Json;
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Exception = System.Exception;

namespace App.Views2
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class DocumentViewerForm : Form, IHeaderFooter
    {
        /// <summary>
        /// Holds the array last received from the page through SetHeader.
        /// </summary>
        private GARTARO.Data.CS.ManagerProcedure.Report.Models.ПриложенныйДокумент[] documents;
        private readonly Guid procedureId;
        private IContainer components;
        private WebBrowser browser;

        public GARTARO.Data.CS.ManagerProcedure.Report.Models.ПриложенныйДокумент[] GetDocuments()
        {
            return documents;
        }

        public void SetDocuments(GARTARO.Data.CS.ManagerProcedure.Report.Models.ПриложенныйДокумент[] value)
        {
            documents = value;
        }

        /// <summary>
        /// Cancels the browser's own context menu unless the element under the mouse passes
        /// IsRelevantElement.
        /// </summary>
        private readonly HtmlElementEventHandler contextMenuHandler = (sender, args) =>
        {
            HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(args.ClientMousePosition);
            args.ReturnValue = HtmlFieldFilter.IsRelevantElement(element);
        };

        /// <summary>
        /// Leaves procedureId as Guid.Empty and sets up no script object and no Navigated handler.
        /// </summary>
        public DocumentViewerForm()
        {
            InitializeComponent();
        }

        public DocumentViewerForm(Guid procedureId, GARTARO.Data.CS.ManagerProcedure.Report.Models.ПриложенныйДокумент[] attachedDocuments)
        {
            InitializeComponent();

            this.procedureId = procedureId;

            browser.ObjectForScripting = this;
            browser.ObjectForScripting = this;
            browser.AllowWebBrowserDrop = false;
            // Script errors inside the page are not shown to the user as browser dialogs.
            browser.ScriptErrorsSuppressed = true;
            // Each navigation creates a new Document, so the context menu handler has to be
            // attached again after every navigation.
            this.browser.Navigated += new System.Windows.Forms.WebBrowserNavigatedEventHandler(this.OnBrowserNavigated);
        }

        private void OnBrowserNavigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            AttachContextMenuHandler();
        }

        protected void AttachContextMenuHandler()
        {
            if (this.browser.Document != null)
            {
                // Removing before adding keeps the handler from being attached twice to the same
                // document.
                this.browser.Document.ContextMenuShowing -= contextMenuHandler;
                this.browser.Document.ContextMenuShowing += contextMenuHandler;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Runs before the components are disposed. DetachHandlers returns early if the browser
            // is already gone.
            DetachHandlers();

            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void DetachHandlers()
        {
            if (browser == null || browser.IsDisposed)
            {
                return;
            }

            // A new delegate instance still removes the subscription, because delegates compare
            // equal by target and method.
            browser.Navigated -= new WebBrowserNavigatedEventHandler(OnBrowserNavigated);
            if (browser.Document != null)
            {
                browser.Document.ContextMenuShowing -= contextMenuHandler;
            }
        }

        public void Open()
        {
            // Setting DialogResult on a modal form closes it with OK.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        public string GetTrailer()
        {
            try
            {
                ManagerProcedureDataSet.ManagerProcedureRow procedure = ProcedureService.LoadByIdentifier(procedureId).A[0];

                return JsonConvert.SerializeObject(
                    new App.Mail.Tracking.ProcedureInfo2
                    {
                        ProcedureType = RecordHelper.GetOwnershipCode(RecordHelper.FindAssetType(procedure.a, null)),
                        Documents = AttachedDocsData.Collect(procedure),
                    }
                );
            }
            catch(Exception e)
            {
                // The error is wrapped with a localized message, so the calling script receives it
                // as an exception.
                throw new Exception(StringTable.dUK(), e);
            }
        }

        /// <exception cref="Exception"/>
        public void SetHeader(string documentsJson)
        {
            try
            {
                // The array is stored first, and the raw JSON text is then saved for the
                // procedure. A deserialization failure skips the save.
                SetDocuments(JsonConvert.DeserializeObject<GARTARO.Data.CS.ManagerProcedure.Report.Models.ПриложенныйДокумент[]>(documentsJson));
                ProcedureService.UpdateStatusText(procedureId, documentsJson, null);
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.dUk(), e);
            }
        }

        public void SetTrailer(string message)
        {
            MessageDisplay.ShowInformation(this, message);
        }

        public string GetHeader()
        {
            try
            {
                // The action is recorded before the defaults are collected, so it is logged even
                // if collecting fails.
                RegisterAction(DocumentCode.Cy);
                return JsonConvert.SerializeObject(
                    AttachedDocsData.CollectDefault(procedureId)
                );
            }
            catch (Exception e)
            {
                throw new Exception(StringTable.dUL(), e);
            }
        }

        /// <summary>
        /// Hides Form.Close. A call through this type only records an action and does not close the
        /// form. A call through a Form reference still closes it.
        /// </summary>
        public new void Close()
        {
            RegisterAction(DocumentCode.CY);
        }

        public void Flush()
        {
            RegisterAction(DocumentCode.CZ);
        }

        private void RegisterAction(DocumentCode code)
        {
            ControlPersonCache.A().ProcessById(DbConnectionManager.Connection, procedureId, code, null);
        }

        private void FormLoaded(object sender, EventArgs e)
        {
            // Loading starts on Load. The Navigated handler then attaches the context menu filter.
            this.browser.Navigate(AppPaths.aC());
        }

        private void FormClosingHandler(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Runs a script function in the page before closing. A failure is shown to the
                // user, but closing is not cancelled.
                WebBrowserExtensions.CallScript(browser, StringTable.dUl());
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionDialog(StringTable.dUM(), ex, null);
            }
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Escape with no modifier keys ends the dialog with OK instead of the default
            // handling.
            if ((ModifierKeys == Keys.None) && (keyData == Keys.Escape))
            {
                Open();
                return true;
            }

            return base.ProcessDialogKey(keyData);
        }

        private void InitializeComponent()
        {
            browser = new WebBrowser();
            this.SuspendLayout();

            //  browser
            browser.Dock = DockStyle.Fill;
            browser.Location = new System.Drawing.Point(0, 0);
            browser.MinimumSize = new System.Drawing.Size(20, 20);
            browser.Name = StringTable.ByL();
            browser.Size = new System.Drawing.Size(949, 611);
            browser.TabIndex = 0;

            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(949, 611);
            this.Controls.Add(browser);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            this.Name = StringTable.dUm();
            ShowIcon = false;
            StartPosition = FormStartPosition.CenterScreen;
            Text = StringTable.dUN();
            FormClosing += new FormClosingEventHandler(FormClosingHandler);
            Load += new EventHandler(FormLoaded);

            ResumeLayout(false);
        }
    }
}
