/*
 * Runs a modal dialog around an embedded WebBrowser page and lets that page's script call back
 * into this form through ObjectForScripting to load and save the list of attached documents for
 * one procedure. The procedure id and the document array are the shared state: GetViewContent and
 * GetDefaultDocList send JSON to the page, and SaveAttachedDocList takes the edited JSON back,
 * keeps it in memory and persists it. The constructor wires the browser before Load navigates to
 * the page, and every navigation re-hooks the context-menu filter. Closing the form by any route
 * first asks the page script to save and close.
 */
using System;
using System.Windows.Forms;
using GARTARO.ReportPreviewPersonal.Report.Models.AttachedDocs;
using App.Payments;
using Interop.Datamart;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;

namespace GARTARO.ReportPreviewPersonal.Report.Forms
{
    /// <summary>
    /// The WebBrowser control only accepts a COM-visible object as ObjectForScripting, so this
    /// attribute is what lets the page's script reach the public methods below.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class FormManagerReportAttachedDocs : Form, IManagerReportAttachedDocsExternal
    {
        /// <summary>
        /// Stays Guid.Empty when the parameterless constructor is used; every lookup, save and
        /// statistics call below is keyed by it.
        /// </summary>
        private readonly Guid _manProcId;

        /// <summary>
        /// Filled by the constructor, serialized to the page by GetViewContent and replaced by each
        /// successful SaveAttachedDocList.
        /// </summary>
        private Models.ПриложенныйДокумент[] _приложенныеДокументы;

        private System.ComponentModel.IContainer components;

        private WebBrowser webBrowser;

        /// <summary>
        /// Lets the opener read the list the page last saved once the dialog has closed.
        /// </summary>
        public Models.ПриложенныйДокумент[] ПриложенныеДокументы
        {
            get => _приложенныеДокументы;
            set => _приложенныеДокументы = value;
        }

        /// <summary>
        /// Performs no browser wiring and sets no procedure id, so only the other constructor gives
        /// a working dialog.
        /// </summary>
        public FormManagerReportAttachedDocs()
        {
            InitializeComponent();
        }

        public FormManagerReportAttachedDocs(Guid manProcId, Models.ПриложенныйДокумент[] documentList)
        {
            // Must run first because it creates webBrowser, which the next lines configure.
            InitializeComponent();
            _manProcId = manProcId;
            ПриложенныеДокументы = documentList;
            webBrowser.ObjectForScripting = this;

            webBrowser.ObjectForScripting = this;
            // Without this, dropping a file onto the browser would navigate it away from the page.
            webBrowser.AllowWebBrowserDrop = false;
            webBrowser.ScriptErrorsSuppressed = true;
            // Each navigation produces a new Document, so the context-menu handler is attached
            // again after every navigation.
            webBrowser.Navigated += WebBrowserOnNavigated;
        }

        /// <summary>
        /// Kept in a readonly field so the same delegate instance can be removed and re-added.
        /// Setting ReturnValue to false suppresses the browser's own menu, so it opens only over
        /// elements the helper accepts.
        /// </summary>
        private readonly HtmlElementEventHandler InputContextMenuHandler = (sender, e) =>
        {
            var el = (sender as HtmlDocument).GetElementFromPoint(e.ClientMousePosition);
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(el);
        };

        private void WebBrowserOnNavigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        protected void SetContextMenuItemForInputElement()
        {
            if (webBrowser.Document != null)
            {
                // Removing before adding keeps the handler attached once even when Navigated fires
                // again for the same Document; removing a handler that is not attached does
                // nothing.
                webBrowser.Document.ContextMenuShowing -= InputContextMenuHandler;
                webBrowser.Document.ContextMenuShowing += InputContextMenuHandler;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Runs before base.Dispose so the handlers come off while the browser still exists.
            DisposeMembers();

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }
        private void DisposeMembers()
        {
            // Reading Document on a disposed browser would throw, so cleanup stops here.
            if (webBrowser == null || webBrowser.IsDisposed)
                return;

            webBrowser.Navigated -= WebBrowserOnNavigated;
            if (webBrowser.Document != null)
            {
                webBrowser.Document.ContextMenuShowing -= InputContextMenuHandler;
            }
        }
        
        public void CloseForm()
        {
            // Setting DialogResult on a modal form closes it, which raises FormClosing and so the
            // save script.
            DialogResult = DialogResult.OK;
        }

        public string GetViewContent()
        {
            try
            {
                // Indexing [0] assumes the procedure row exists. The procedure id is turned into a
                // type and then a short name, and sent to the page with the current list.
                var manProcRow = ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure[0];

                return JsonConvert.SerializeObject(new AttachedDocsSettings
                {
                    ProcedureTypeName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manProcRow.procedure_id)),
                    DocumentList = ПриложенныеДокументы
                });
            }
            catch(Exception ex)
            {
                throw new Exception("Ошибка при получении данных для формы", ex);
            }
        }

        public void SaveAttachedDocList(string jsonAttachedDocList)
        {
            try
            {
                // The in-memory list is replaced before the database write, so a failed write
                // leaves it ahead of what was stored; JSON that does not parse changes neither.
                ПриложенныеДокументы = JsonConvert.DeserializeObject<Models.ПриложенныйДокумент[]>(jsonAttachedDocList);
                ManagerProcedureBO.UpdateAttachedDocsPersonal(_manProcId, jsonAttachedDocList);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при сохранении списка приложений для отчета АУ", ex);
            }
        }

        public void AlertInfo(string message)
        {
            Alert.Info(this, message);
        }

        public bool ShowConfirmItemDelete()
        {
            throw new NotSupportedException();
        }

        // Список документов по умолчанию
        public string GetDefaultDocList()
        {
            try
            {
                // Statistics are sent before the default list is built, so a failure there also
                // stops the list from being returned.
                SendStatistic(DMStatisticSections.DMStatisticSection_WO_ManReport_AttachedDocs);
                return JsonConvert.SerializeObject(
                    AttachedDocumentProvider.GetAttachedDocumentsById(_manProcId, DateTime.Now));
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении списка документов по умолчанию", ex);
            }
        }

        public void SendStatisticsDocumentSave()
        {
            SendStatistic(DMStatisticSections.DMStatisticSection_WO_ManReport_AttachedDocumentUpload);
        }

        public void SendStatisticsRemoveAllDocuments()
        {
            SendStatistic(DMStatisticSections.DMStatisticSection_WO_ManReport_AttachedDocumentDeleteAll);
        }

        private void SendStatistic(DMStatisticSections dataSection)
        {
            // Every statistics event goes through the shared DB.g_Connection and carries this
            // form's procedure id.
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, _manProcId, dataSection);
        }

        private void FormAttachedDocsOnLoad(object sender, EventArgs e)
        {
            // Navigation waits for Load, so the page starts with ObjectForScripting already set by
            // the constructor.
            webBrowser.Navigate(PathHelper.ManagerReportAttachedDocsIndexPath);
        }

        private void FormAttachedDocsOnFormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // A script failure is only reported; e.Cancel is not set, so the form still
                // closes.
                webBrowser.InvokeScript("window.externalObj.saveAndClose();");
            }
            catch (Exception ex)
            {
                Alert.Error("При сохранении списка документов произошла ошибка", ex);
            }
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Escape with no modifier keys takes the same route as CloseForm, and returning true
            // marks the key as handled.
            if (ModifierKeys == 0 && keyData == Keys.Escape)
            {
                CloseForm();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        private void InitializeComponent()
        {
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            // 
            // webBrowser
            // 
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(949, 611);
            this.webBrowser.TabIndex = 0;
            // 
            // FormManagerReportAttachedDocs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(949, 611);
            this.Controls.Add(this.webBrowser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormManagerReportAttachedDocs";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Редактирование списка приложений к отчету АУ";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormAttachedDocsOnFormClosing);
            this.Load += new System.EventHandler(this.FormAttachedDocsOnLoad);
            this.ResumeLayout(false);
        }
    }
}
