/*
 * Hosts a WebBrowser page for one procedure and gives the page methods to send a report, save or
 * open report files, run a background import, and read manager, debtor and address data as JSON.
 * The constructors load the procedure row. When given a file, they read its content into
 * pendingData, and HandleLoad checks that content as JSON before navigating to the start page.
 * When enabled is false, the action methods only call closedHandler. A successful send sets
 * Result, which makes a close that is not cancelled end with DialogResult.OK.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Web;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using System.Xml;
using log4net;
using Newtonsoft.Json;
using AmaCore;
using App.Calendar2;
using App.ClaimQueries;
using App.Core;
using App.Data4;
using App.Resources;
using Bankruptcy.Core;
using CreditorRegistry;
using DataAccess;
using DataSync;

namespace Addresses
{
    /// <summary>
    /// ComVisible exposes the public members to COM, which the WebBrowser control requires of an
    /// object used as a page's scripting object.
    /// </summary>
    [ComVisible(true)]
    public class BrowserForm : global::App.Views.BrowserFormBase
    {
        /// <summary>
        /// Set only after a successful send in ShowPage; HandleClosing reads it to choose the
        /// dialog result.
        /// </summary>
        public global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow Result;

        private readonly ILog log;

        private readonly global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure;

        /// <summary>
        /// Holds the text read from the file given to the second constructor, or empty. HandleLoad
        /// clears it when it is not valid JSON, and GetPendingPath hands it out.
        /// </summary>
        private string pendingData;

        /// <summary>
        /// True after a successful send; ShowPage then asks before sending again.
        /// </summary>
        private bool sent;

        /// <summary>
        /// When false, ShowPage, ShowMessage and HookContextMenu do nothing but call closedHandler.
        /// </summary>
        private readonly bool enabled;

        private readonly bool isDraft;

        private readonly ClosedHandler closedHandler;

        /// <summary>
        /// transform and callback are only passed on to the BackgroundImporter that StartImport
        /// creates.
        /// </summary>
        private global::App.Records.BackgroundImporter.TransformFunc transform;

        private global::App.Records.BackgroundImporter.ResultCallback callback;

        public BrowserForm(Guid procedureId, global::App.Records.BackgroundImporter.TransformFunc transform, global::App.Records.BackgroundImporter.ResultCallback callback, bool enabled, ClosedHandler closedHandler, bool isDraft)
        {
            log = LogManager.GetLogger(typeof(BrowserForm));
            pendingData = string.Empty;
            SetupForm();
            // procedure is assigned only when the lookup finds at least one row; otherwise it
            // stays null.
            if (ProcedureService.LoadByIdentifier(procedureId).Procedures.Count > 0)
            {
                this.procedure = ProcedureService.LoadByIdentifier(procedureId).Procedures[0];
            }
            // Script errors from the hosted page are not shown as dialogs.
            Browser.ScriptErrorsSuppressed = true;
            this.enabled = enabled;
            this.transform = transform;
            this.callback = callback;
            this.closedHandler = closedHandler;
            this.isDraft = isDraft;
        }

        public BrowserForm(Guid procedureId, string filePath, global::App.Records.BackgroundImporter.TransformFunc transform, global::App.Records.BackgroundImporter.ResultCallback callback, bool enabled, ClosedHandler closedHandler, bool isDraft) : this(procedureId, transform, callback, enabled, closedHandler, isDraft)
        {
            // The file is read at once, with XML converted to JSON by TryOpenUrl, so a read or
            // parse failure throws from the constructor.
            string data = this.TryOpenUrl(filePath);
            pendingData = data;
        }

        public override string GetTitleText()
        {
            return StringTable.BrowserTitle();
        }

        /// <summary>
        /// Starting jobs for this form just closes it.
        /// </summary>
        public override void StartJobs()
        {
            Close();
        }

        public void ShowPage(string data)
        {
            if (!enabled)
            {
                if (closedHandler != null)
                {
                    closedHandler(this);
                }
                return;
            }
            if (!sent)
            {
                global::App.Records.ReportWorker worker = new global::App.Records.ReportWorker();
                worker.IsDraft = this.isDraft;
                ProgressDialog dialog = new ProgressDialog(StringTable.SendingCaption(), worker);
                // The worker receives the page data and the procedure's IdentifierValue4.
                worker.Start(data, this.procedure.IdentifierValue4);
                // The progress dialog is shown only when the state is Level0 after Start. After it
                // closes, Level1 with neither a matched record nor an exception gives a no-result
                // warning, Level1 with an exception shows that exception, and Level2 ends quietly.
                if (worker.Progress.GetState() == global::App.Core2.Priority.Level0)
                {
                    dialog.ShowDialog();
                    dialog.Dispose();
                    if (worker.Progress.GetState() == global::App.Core2.Priority.Level1)
                    {
                        if (worker.MatchedRecord == null && worker.GetLastException() == null)
                        {
                            MessageDisplay.ShowWarning(this, StringTable.NoResultMessage());
                            return;
                        }
                        if (worker.GetLastException() != null)
                        {
                            MessageDisplay.ShowExceptionDialog(StringTable.SendErrorMessage(), worker.GetLastException(), null);
                            return;
                        }
                    }
                    if (worker.Progress.GetState() == global::App.Core2.Priority.Level2)
                    {
                        return;
                    }
                }
                // Every other outcome reaches these checks. A false ReadLastSequence shows the
                // worker's status message, and a true GetProcessedCount shows the draft warning;
                // neither marks the report as sent.
                if (!worker.ReadLastSequence())
                {
                    MessageDisplay.ShowWarning(this, worker.StatusMessage);
                    return;
                }
                if (worker.GetProcessedCount())
                {
                    MessageDisplay.ShowWarning(this, StringTable.DraftResultMessage());
                    return;
                }
                // Success: inform the user, queue a ReportSent entry, mark the report sent and
                // keep the matched record as Result.
                MessageDisplay.ShowInformation(this, StringTable.SentMessage() + Environment.NewLine + worker.StatusMessage);
                ControlPersonCache.GetInstance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.ReportSent);
                sent = true;
                Result = worker.MatchedRecord;
                return;
            }
            // Already sent: on yes, sent is cleared and the method calls itself once, which then
            // takes the send branch above.
            if (MessageDisplay.ConfirmYesNo(this, StringTable.ResendQuestion()))
            {
                sent = false;
                this.ShowPage(data);
            }
        }

        public void ShowMessage(string data)
        {
            if (!enabled)
            {
                if (closedHandler != null)
                {
                    closedHandler(this);
                }
                return;
            }
            // The save dialog starts in the user's Personal folder, with the default name,
            // extension and filter from StringTable.
            SaveFileDialog dialog = new SaveFileDialog
            {
                DefaultExt = StringTable.FileExtension(),
                Filter = StringTable.FileFilter(),
                RestoreDirectory = true,
                Title = StringTable.SaveDialogTitle(),
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                FileName = StringTable.DefaultFileName()
            };
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                StreamWriter writer;
                // File.CreateText creates or overwrites the chosen file; an exception from it is
                // outside the try and reaches the caller.
                using (writer = File.CreateText(dialog.FileName))
                {
                    // Only the write and the FileSaved entry are guarded; a failure there shows a
                    // save warning instead of throwing.
                    try
                    {
                        writer.Write(data);
                        ControlPersonCache.GetInstance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.FileSaved);
                        return;
                    }
                    catch (Exception)
                    {
                        MessageDisplay.ShowWarning(this, StringTable.SaveErrorMessage());
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Lets the user pick one existing file and returns its content through TryOpenUrl. It
        /// returns an empty string when the form is disabled, the dialog is cancelled or an
        /// IOException occurs.
        /// </summary>
        public string HookContextMenu()
        {
            if (!enabled)
            {
                if (closedHandler != null)
                {
                    closedHandler(this);
                }
                return string.Empty;
            }
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = StringTable.FileFilter();
                dialog.CheckFileExists = true;
                dialog.DefaultExt = StringTable.FileExtension();
                dialog.RestoreDirectory = true;
                dialog.Multiselect = false;
                dialog.Title = StringTable.OpenDialogTitle();
                if (dialog.ShowDialog(this) == DialogResult.OK)
                {
                    // Only IOException is handled here; other exceptions from TryOpenUrl, such as
                    // an XML parse error, propagate to the caller.
                    try
                    {
                        // The FileOpened entry is queued before the read, so it is recorded even
                        // when reading fails.
                        ControlPersonCache.GetInstance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.FileOpened);
                        return this.TryOpenUrl(dialog.FileName);
                    }
                    catch (IOException particular)
                    {
                        MessageDisplay.ShowExceptionDialog(StringTable.OpenErrorMessage(), particular, null);
                        return string.Empty;
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns file content as text. Content starting with the XML header is parsed, mapped
        /// into a report object and serialized to JSON with Json.NET; anything else is returned as
        /// read.
        /// </summary>
        public string TryOpenUrl(string path)
        {
            string content = File.ReadAllText(path);
            if (content.StartsWith(StringTable.XmlHeader()))
            {
                XmlDocument document = new XmlDocument();
                // A null XmlResolver keeps LoadXml from resolving external resources such as DTDs
                // or external entities.
                document.XmlResolver = null;
                document.LoadXml(content);
                XmlReportMapper mapper = new XmlReportMapper();
                XmlDocumentInfo info = mapper.DeserializeReport(path, document);
                return JsonConvert.SerializeObject(mapper.MapReport(info));
            }
            // Non-XML content is read again from disk and returned unchanged.
            return File.ReadAllText(path);
        }

        /// <summary>
        /// Runs the stored transform and callback on the data through a BackgroundImporter. The
        /// progress dialog and the DataImported entry appear only when the importer's state is
        /// Level0 after Start.
        /// </summary>
        public void StartImport(string data)
        {
            global::App.Records.BackgroundImporter importer = new global::App.Records.BackgroundImporter(transform, callback);
            importer.Start(data);
            if (importer.Progress.GetState() == global::App.Core2.Priority.Level0)
            {
                ProgressDialog dialog = new ProgressDialog(StringTable.ImportCaption(), importer);
                dialog.ShowDialog();
                dialog.Dispose();
                ControlPersonCache.GetInstance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.DataImported);
            }
        }

        /// <summary>
        /// Returns the file content stored by the second constructor, or empty, not a path.
        /// </summary>
        public string GetPendingPath()
        {
            return pendingData;
        }

        /// <summary>
        /// The data argument is ignored; a fixed information message is shown.
        /// </summary>
        public void ShowInfo(string data)
        {
            MessageDisplay.ShowInformation(this, StringTable.InfoMessage());
        }

        /// <summary>
        /// Serializes four values from the procedure's manager row: Column16, Column19, Column20,
        /// and then Column47 rendered through PartyDetails, or Column18 when Column47 is null.
        /// </summary>
        public string GetDocumentSettings()
        {
            ManagerDataSet.ManagerRow manager = DebtorRepository2.LoadManagers(this.procedure.ManagerId).Managers[0];
            global::System.Web.Script.Serialization.JavaScriptSerializer serializer = new global::System.Web.Script.Serialization.JavaScriptSerializer();
            return serializer.Serialize(new Quadruple<string, string, string, string>(manager.Column16, manager.Column19, manager.Column20, manager.IsColumn47Null() ? manager.Column18 : new PartyDetails(manager.Column47).ToDisplayString()));
        }

        public string GetDocumentMetadata()
        {
            // Returns the debtor's last, first and middle names, in that order, as JSON.
            DebtorTable.DebtorRow debtor = DebtorRepository.LoadDebtorDefault(this.procedure.DebtorId).Debtors[0];
            return new global::System.Web.Script.Serialization.JavaScriptSerializer().Serialize(new Triple<string, string, string>(debtor.LastName, debtor.FirstName, debtor.MiddleName));
        }

        public string GetSelectedData()
        {
            // Returns the address of the first contact found for the procedure's IdentifierValue2,
            // wrapped in a Holder and serialized.
            global::CreditorRegistry.BankContactCollection.ContactRow contact = AddressRepository.LoadByKey(this.procedure.IdentifierValue2, null, null).Contacts[0];
            return new global::System.Web.Script.Serialization.JavaScriptSerializer().Serialize(new Holder<string>(contact.Address));
        }

        /// <summary>
        /// Called from the first constructor before any field is set; it wires the Load and Closing
        /// handlers.
        /// </summary>
        private void SetupForm()
        {
            Text = StringTable.FormTitle();
            this.Width = 1050;
            this.Height = 685;
            this.MinimumSize = new System.Drawing.Size(500, 500);
            base.Load += this.HandleLoad;
            base.Closing += this.HandleClosing;
        }

        private void HandleClosing(object sender, global::System.ComponentModel.CancelEventArgs e)
        {
            // e.Cancel takes the answer to the close question. Only when the close goes ahead and
            // a report was sent is DialogResult set to OK.
            e.Cancel = MessageDisplay.ConfirmYesNo(this, StringTable.CloseQuestion());
            if (Result != null && !e.Cancel)
            {
                DialogResult = global::System.Windows.Forms.DialogResult.OK;
            }
        }

        private void HandleLoad(object sender, EventArgs e)
        {
            // Invalid pending content is reported once and dropped before the page loads, so
            // GetPendingPath then returns empty.
            if (!string.IsNullOrEmpty(pendingData) && !this.IsValidJson(pendingData))
            {
                MessageDisplay.ShowInformation(this, StringTable.InvalidDataMessage());
                pendingData = string.Empty;
            }
            // The Uri constructor throws if the start page address is not absolute.
            Uri url = new Uri(AppPaths.StartPageUrl(), UriKind.Absolute);
            log.Debug(StringTable.NavigateLogPrefix() + ((url != null) ? url.ToString() : null));
            this.Browser.Navigate(url);
            // This calls the base class's HookContextMenu, not the public file-opening method of
            // the same name in this class.
            base.HookContextMenu();
        }

        /// <summary>
        /// Any deserialization error is logged and yields false; valid here means
        /// JavaScriptSerializer can parse the text.
        /// </summary>
        private bool IsValidJson(string data)
        {
            try
            {
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                serializer.DeserializeObject(data);
                return true;
            }
            catch (Exception particular)
            {
                this.log.Error(particular);
                return false;
            }
        }

        /// <summary>
        /// Receives this form when an action is refused because enabled is false.
        /// </summary>
        public delegate void ClosedHandler(BrowserForm form);
    }
}
