/*
 * Hosts a local web page in a WebBrowser and exposes this COM-visible form to the page's script
 * through ObjectForScripting, so the page calls its public methods as callbacks. The page pulls
 * its data with GetViewContent (procedure type name plus document list, as JSON) and
 * GetDefaultDocList, and it pushes edits back through SaveAttachedDocList, which updates both the
 * ПриложенныеДокументы property and the stored procedure record. Loading the form starts
 * navigation. Each Navigated event re-hooks the context-menu filter on the new document. Closing
 * the form runs the page's saveAndClose script, and Dispose unhooks the browser events.
 */
using System;
using System.Windows.Forms;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.DictionaryDS;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using Interop.Datamart;
using GARTARO.Data.CS.ManagerProcedure.Report.Models;

namespace GARTARO.Data.CS.ManagerProcedure.Report.Forms
{
    /// <summary>
    /// Форма для работы со списком приложений отчета АУ
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class FormManagerReportAttachedDocs : Form, IManagerReportAttachedDocsExternal
    {
        /// <summary>
        /// Procedure key used by every data and statistics call. Only the second constructor sets
        /// it, so the designer constructor yields a form whose data calls have no real procedure to
        /// work on.
        /// </summary>
        private readonly System.Guid manProcId;
        /// <summary>
        /// Список приложенных документов
        /// </summary>
        private ПриложенныйДокумент[] документы;

        /// <summary>
        /// Designer container; disposed in Dispose only when disposing is true.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.WebBrowser webBrowser;

        /// <summary>
        /// Свойство для доступа к списку приложенных документов
        /// </summary>
        public ПриложенныйДокумент[] ПриложенныеДокументы 
        {
            get 
            {
                return документы;
            }
            set 
            {
                документы = value;
            }
        }

        /// <summary>
        /// One shared delegate, so the unsubscribe in SetContextMenuItemForInputElement and
        /// RemoveEvents matches the subscribe exactly.
        /// </summary>
        private readonly HtmlElementEventHandler contextMenuShowingHandler = HtmlElement_ContextMenuShowing;

        /// <summary>
        /// Конструктор для класса FormManagerReportAttachedDocs в режиме разработки
        /// </summary>
        public FormManagerReportAttachedDocs()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Конструктор для класса FormManagerReportAttachedDocs в режиме работы программы
        /// </summary>
        /// <param name="manProcId">Id НП</param>
        /// <param name="documentList">Список приложенных документов</param>
        public FormManagerReportAttachedDocs(Guid manProcId, ПриложенныйДокумент[] documentList)
        {
            contextMenuShowingHandler = HtmlElement_ContextMenuShowing;
            InitializeComponent();            
            this.manProcId = manProcId;
            документы = documentList;
            // The page's script reaches the public methods of this form through this object; it
            // works because the class is marked ComVisible.
            webBrowser.ObjectForScripting = this;
            webBrowser.ObjectForScripting = this;
            webBrowser.AllowWebBrowserDrop = false;
            // Hides the browser's script error dialogs, so failures in the page do not pop up
            // modal boxes.
            webBrowser.ScriptErrorsSuppressed = true;
            // Every navigation creates a new Document, so the context-menu handler must be
            // attached again after each one.
            webBrowser.Navigated += WebBrowser_Navigated;
        }

        /// <summary>
        /// Разрешает контекстное меню только для элементов, которые его поддерживают
        /// </summary>
        private static void HtmlElement_ContextMenuShowing(object sender, HtmlElementEventArgs e)
        {
            // The sender is the HtmlDocument raising the event; the element is looked up under the
            // mouse position.
            HtmlElement element = ((HtmlDocument)sender).GetElementFromPoint(e.ClientMousePosition);
            // A false ReturnValue suppresses the browser's own context menu for that element.
            e.ReturnValue = ContextMenuHelper.IsHtmlElementContextMenuAvailable(element);
        }

        private void WebBrowser_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            SetContextMenuItemForInputElement();
        }

        /// <summary>
        /// Устанавливает свойства контекстного меню браузера
        /// </summary>
        protected void SetContextMenuItemForInputElement()
        {
            if (this.webBrowser.Document != null)
            {
                // Removing before adding keeps at most one subscription when the same document
                // raises Navigated more than once.
                this.webBrowser.Document.ContextMenuShowing -= contextMenuShowingHandler;
                this.webBrowser.Document.ContextMenuShowing += contextMenuShowingHandler;
            }
        }

        /// <summary>
        /// Отписывается от событий браузера и освобождает ресурсы формы
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Runs before base.Dispose, while the browser may still be alive; it also runs when
            // disposing is false.
            RemoveEvents();
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void RemoveEvents()
        {
            // Makes a repeat Dispose, or one after the browser is gone, a no-op.
            if (webBrowser == null || webBrowser.IsDisposed)
            {
                return;
            }

            webBrowser.Navigated -= WebBrowser_Navigated;

            if (this.webBrowser.Document != null)
            {
                this.webBrowser.Document.ContextMenuShowing -= contextMenuShowingHandler;
            }
        }

        /// <summary>
        /// Закрыть форму
        /// </summary>
        public void CloseForm()
        {
            // Setting DialogResult on a form shown with ShowDialog closes it, which raises
            // FormClosing and so the page's save step.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Получает список документов для обработки в браузере
        /// </summary>
        /// <returns>Строка со списком приложенных документов в формате json</returns>
        public string GetViewContent()
        {
            try
            {
                // Takes the first matching row; an empty result throws, and the catch below wraps
                // that.
                var manProcRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];

                // The JSON object carries the short procedure name and the current document list
                // from the provider.
                return JsonConvert.SerializeObject(new Models.AttachedDocs.AttachedDocsSettings
                {
                    ProcedureTypeName = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manProcRow.procedure_id, null)),
                    DocumentList = AccountActions.AttachedDocsProvider.GetDocumentList(manProcRow)
                });
            }
            catch (Exception ex)
            {
                // The cause is kept as InnerException; the exception goes back to the calling
                // script.
                throw new Exception("Ошибка при получении данных для формы", ex);
            }
        }

        /// <summary>
        /// Сохраняет список приложений к отчету АУ
        /// </summary>
        /// <param name="jsonAttachedDocList">Список приложений в формате json</param>
        public void SaveAttachedDocList(string jsonAttachedDocList)
        {
            try
            {
                // If the JSON does not parse, neither the property nor the database changes; if
                // the database update fails, the property has already been replaced.
                ПриложенныеДокументы = JsonConvert.DeserializeObject<ПриложенныйДокумент[]>(jsonAttachedDocList);
                // The JSON string is stored exactly as the page sent it, not re-serialized from
                // the parsed array.
                ManagerProcedureBO.UpdateAttachedDocs(manProcId, jsonAttachedDocList, null);
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при сохранении списка приложений для отчета АУ", ex);
            }
        }

        /// <summary>
        /// Отображает диалоговое окно с переданным текстом сообщения с информацией
        /// </summary>
        /// <param name="message">Текст сообщения</param>
        public void AlertInfo(string message)
        {
            Alert.Info(this, message);
        }

        public bool ShowConfirmItemDelete()
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Возвращает список документов по умолчанию
        /// </summary>
        /// <returns>Список документов по умолчанию</returns>
        public string GetDefaultDocList()
        {
            try 
            {
                // Statistics are sent before the list is built, so the event is recorded even when
                // building the list fails.
                SendStatistics(DMStatisticSections.dmssManagerProcedureReportAttachedDocsAddDefaultDocList);
                return JsonConvert.SerializeObject(AccountActions.AttachedDocsProvider.GetDefaultDocumentList(manProcId));
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при получении списка документов по умолчанию", ex);
            }
        }

        /// <summary>
        /// Called from the page's script when documents are saved.
        /// </summary>
        public void SendStatisticsDocumentSave()
        {
            SendStatistics(DMStatisticSections.dmssManagerProcedureReportAttachedDocsSave);
        }

        /// <summary>
        /// Called from the page's script when the whole list is cleared.
        /// </summary>
        public void SendStatisticsRemoveAllDocuments()
        {
            SendStatistics(DMStatisticSections.dmssManagerProcedureReportAttachedDocsClear);
        }

        private void SendStatistics(DMStatisticSections section)
        {
            // Sends through the global connection DB.g_Connection for this form's procedure.
            DMStatisticSender.Instance.SendStatisticByManprocId(DB.g_Connection, this.manProcId, section, null);
        }

        private void FormManagerReportAttachedDocs_Load(object sender, EventArgs e)
        {
            // Navigation starts only on Load; the Navigated handler then hooks the context menu.
            this.webBrowser.Navigate(PathHelper.ManagerReportAttachedDocsIndexPath);
        }

        private void FormManagerReportAttachedDocs_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // The page handles saving; e.Cancel is never set, so a script error is shown but
                // the form still closes.
                BrowserExtension.InvokeScript(this.webBrowser, "window.externalObj.saveAndClose();");
            }
            catch (Exception ex)
            {
                Alert.Error("При сохранении списка документов произошла ошибка", ex, null);
            }
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Only a bare Escape closes the form; returning true marks the key as handled, so the
            // base class does not process it again.
            if (((Control.ModifierKeys == Keys.None)) && (keyData == Keys.Escape))
            {
                this.CloseForm();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// Fixed 949×611 dialog with the browser docked to fill it; the Load and FormClosing
        /// hookups here drive page loading and saving on close.
        /// </summary>
        private void InitializeComponent()
        {
            this.webBrowser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            this.webBrowser.Dock = System.Windows.Forms.DockStyle.Fill;
            this.webBrowser.Location = new System.Drawing.Point(0, 0);
            this.webBrowser.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser.Name = "webBrowser";
            this.webBrowser.Size = new System.Drawing.Size(949, 611);
            this.webBrowser.TabIndex = 0;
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
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormManagerReportAttachedDocs_FormClosing);
            this.Load += new System.EventHandler(this.FormManagerReportAttachedDocs_Load);
            this.ResumeLayout(false);
        }
    }
}
