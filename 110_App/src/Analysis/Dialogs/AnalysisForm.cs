/*
 * Hosts an HTML page in a WebView2 container and exposes the form's public methods to that page's
 * script, so the page drives deposit queries, imports, exports and file dialogs. Most
 * script-facing methods follow one pattern: they create a fresh GUID, start the work on a
 * thread-pool task, run any dialog or service call on the UI thread through Invoke, and push a
 * script carrying that GUID back into the page. That GUID is returned to the page at once, so the
 * page can match the later answer to its call. Failures are reported through the deposit service
 * and answered with an error script built from the same GUID. GetFilter stores the folder path
 * that Transform later uses, and closing the form clears the temporary files that GetDefault
 * writes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;

namespace Analysis.Dialogs
{
    /// <summary>
    /// ComVisible is set because OnFormLoad hands this form instance to the web view as its script
    /// object, which makes its public methods reachable from the page.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class AnalysisForm: Form, global::Bankruptcy.Core.IFilterClient
    {
        /// <summary>
        /// Used only by DeleteTemporaryFiles, which writes to this log instead of showing a dialog
        /// because it runs while the form is closing.
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(AnalysisForm));

        /// <summary>
        /// Set once in the constructor. It supplies the database connection for the cache, the
        /// error reporting, and the dialogs that the script calls open.
        /// </summary>
        private global::App.Shared.IProcedureDepositService depositService;

        /// <summary>
        /// Holds the deposit data that FilterBy queries and that SortBy, Exclude and FilterFlag
        /// change. The constructor decides whether it is scoped to one procedure.
        /// </summary>
        private global::App.Messages.DepositCache depositCache;

        /// <summary>
        /// Resolved against the application base path in OnFormLoad.
        /// </summary>
        private const string IndexPageName = "analysis.index.html";

        /// <summary>
        /// Passed to the cache and the importer when base data is not shown, and used by GetFilter
        /// to find the procedure's folder.
        /// </summary>
        private Guid procedureId = Guid.Empty;

        /// <summary>
        /// Empty until GetFilter runs. Transform passes its current value, so a Transform call made
        /// before any GetFilter call gets an empty folder.
        /// </summary>
        private string folderPath = string.Empty;

        /// <summary>
        /// When true, the cache and the importer get a null procedure id instead of procedureId.
        /// </summary>
        private bool showBaseData = true;

        /// <summary>
        /// Built once per form from the application base directory and two string-table parts.
        /// GetDefault copies this file to the temp folder.
        /// </summary>
        private readonly string templateFilePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, global::App.Resources.StringTable.ENg(),
            global::App.Resources.StringTable.ENH());

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Created in InitializeComponent and filled to the whole client area. Every reply to the
        /// page goes through its InvokeScript.
        /// </summary>
        private GARTARO.WebView2Adapter.UCWebView2Container webView;

        /// <summary>
        /// zv must not be null, because its Connection() is called here. bGuid is kept even when
        /// bShowBaseData is true, because GetFilter uses it in both modes.
        /// </summary>
        public AnalysisForm(global::App.Shared.IProcedureDepositService zv, Guid bGuid, bool bShowBaseData)
        {
            InitializeComponent();

            depositService = zv;
            procedureId = bGuid;
            showBaseData = bShowBaseData;

            // Base-data mode builds the cache with a null id, so it is not scoped to one
            // procedure. Otherwise it is scoped to bGuid.
            if (bShowBaseData)
            {
                depositCache = new global::App.Messages.DepositCache(zv.Connection(), null);
            }
            else
            {
                depositCache = new global::App.Messages.DepositCache(zv.Connection(), bGuid);
            }
        }

        /// <summary>
        /// Closes the form with DialogResult.OK, so a modal caller sees success when the page asks
        /// to close.
        /// </summary>
        public void ClearAll()
        {
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// The script object is set before Navigate, so the page can call back into the form as
        /// soon as it starts loading.
        /// </summary>
        private void OnFormLoad(object bSender, EventArgs bEventArgs)
        {
            webView.ObjectForScriptng = this;
            webView.Navigate(global::Bankruptcy.Core.AppPaths.CombineWithBase(IndexPageName));

            RectangleAlignment();
        }

        /// <summary>
        /// Only shrinks the form so it fits the working area of the owner's screen, and does
        /// nothing when there is no owner. For example, a 900×581 form on an 800×600 working area
        /// becomes 800×581, while a smaller form keeps its size.
        /// </summary>
        private void RectangleAlignment()
        {
            if (Owner != null)
            {
                var zScreenWorkingArea = Screen.FromControl(Owner).WorkingArea;
                var zHeight = Height;
                var zWidth = Width;

                if (zHeight > zScreenWorkingArea.Height)
                {
                    zHeight = zScreenWorkingArea.Height;
                }

                if (zWidth > zScreenWorkingArea.Width)
                {
                    zWidth = zScreenWorkingArea.Width;
                }

                Size = new Size(zWidth, zHeight);
            }
        }

        /// <summary>
        /// Called from task continuations on pool threads. Invoke moves the report to the UI thread
        /// and blocks the caller until the report has been handled, so the error script is sent
        /// only after that.
        /// </summary>
        private void ShowError(string bMessage, Exception bException)
        {
            Invoke(
                new Action(
                    () =>
                    {
                        depositService.ReportError(
                            bMessage,
                            bException,
                            this);
                    }
                ));
        }

        /// <summary>
        /// Takes the filter as JSON, queries the cache off the UI thread, and sends the serialized
        /// result back under the returned GUID. A JSON or query failure ends in the faulted branch,
        /// which reports EYJ and sends the error script.
        /// </summary>
        public string FilterBy(string bParameters)
        {
            // A new id for each call. It is the only link between this call and the script that
            // later answers it.
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        // A null or malformed parameter string makes the deserializer throw or
                        // return null inside the task, so the problem shows up as a faulted task,
                        // not as an exception to the page.
                        var zAnalysisData = Newtonsoft.Json.JsonConvert.DeserializeObject<global::App.Shared.ProcedureFilter>(bParameters);

                        // The cache is queried on a pool thread, not the UI thread. Several page
                        // calls can therefore reach depositCache at the same time.
                        var zResult = depositCache.Query(zAnalysisData);

                        var zSerializedResult = Newtonsoft.Json.JsonConvert.SerializeObject(zResult);
                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            zSerializedResult);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        // Task.Run wraps the thrown exception in an AggregateException, so
                        // InnerException is the one the work actually threw.
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYJ(),
                                t.Exception.InnerException);

                            // Every method with a fault branch uses the EYj format with the call
                            // GUID and the fixed text "generic error", so the page can settle the
                            // pending call.
                            var zJSCode = string.Format(
                                global::App.Resources.StringTable.EYj(),
                                zGuid.ToString(),
                                "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                );

            // Returns before the task has finished. The answer comes later through InvokeScript.
            return zGuid.ToString();
        }

        /// <summary>
        /// Parses the deposit id, loads its info through the service on the UI thread, and stores
        /// it in the cache. The page gets true only when the id parsed and info was returned.
        /// </summary>
        public string SortBy(string bDepositGUID)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        // Invoke returns object, so the bool from the UI-thread lambda is unboxed
                        // here.
                        var zResult = (bool)Invoke(
                            new Func<bool>(
                                () =>
                                {
                                    Guid zDepositGUID = Guid.Empty;

                                    // An id that does not parse skips the service call, and the
                                    // page gets false instead of an error.
                                    if (Guid.TryParse(bDepositGUID, out zDepositGUID))
                                    {
                                        var zInfo = depositService.GetDepositInfo(zDepositGUID, this);
                                        if (zInfo != null)
                                        {
                                            depositCache.SetInfo(zDepositGUID, zInfo);
                                            return true;
                                        }
                                    }

                                    return false;
                                }));

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            zResult);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYK(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                                global::App.Resources.StringTable.EYj(),
                                zGuid.ToString(),
                                "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                );

            return zGuid.ToString();
        }

        /// <summary>
        /// Shows a yes/no dialog with bGUID as its text and answers the page with the user's choice
        /// as a bool.
        /// </summary>
        public string Decode(string bGUID)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        var zResult = (bool)Invoke(
                            new Func<bool>(
                                () =>
                                {
                                    return global::App.Grid.MessageDialogs.AskYesNo(
                                        this,
                                        bGUID);
                                }));

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            zResult);

                        webView.InvokeScript(zJSCode);
                    }
                );
            return zGuid.ToString();
        }

        /// <summary>
        /// Reads a JSON array of GUIDs and passes it to the cache's MarkReceived, then always
        /// answers true when no exception occurs.
        /// </summary>
        public string Exclude(string bParameters)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        var zJSArray = Newtonsoft.Json.JsonConvert.DeserializeObject<List<Guid>>(bParameters);

                        // Runs on the pool thread, not through Invoke. Any UI work that
                        // MarkReceived might do is not moved to the UI thread here.
                        depositCache.MarkReceived(zJSArray);

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            true);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYk(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                );
            return zGuid.ToString();
        }

        /// <summary>
        /// Reads a JSON array of GUIDs and lets the service display them with this form as owner.
        /// The page is answered with an empty string once Display returns.
        /// </summary>
        public string Include(string bParameters)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        var zJSArray = Newtonsoft.Json.JsonConvert.DeserializeObject<List<Guid>>(bParameters);

                        Invoke(
                            new Action(
                                () =>
                                {
                                    depositService.Display(zJSArray, this);
                                }));

                        // The reply is sent only after the Invoke call returns, which is after the
                        // Display call has finished.
                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            string.Empty);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYL(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                )
                ;
            return zGuid.ToString();
        }

        /// <summary>
        /// Asks the service for a value using the parameters and the folder saved by GetFilter,
        /// then sends it URI-escaped in the CYv format.
        /// </summary>
        public string Transform(string bParameters)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        var z = Invoke(
                            new Func<string>(
                                () =>
                                {
                                    return depositService.PromptForDeposit(this, bParameters, folderPath);
                                })) as string;

                        // Uri.EscapeDataString throws on null. A null reply from PromptForDeposit
                        // therefore ends in the faulted branch with message EYl.
                        var zJSCode = string.Format(
                            global::App.Resources.StringTable.CYv(),
                            zGuid.ToString(),
                            System.Uri.EscapeDataString(z));
                        
                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYl(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                )
                ;

            return zGuid.ToString();
        }

        /// <summary>
        /// Looks up the procedure's folder and saves it in folderPath for Transform. It returns the
        /// path URI-escaped, or an empty string when no folder is found.
        /// </summary>
        public string GetFilter()
        {
            folderPath = global::DataAccess.DocumentPaths.GetOtherFolderPath(procedureId);

            if (string.IsNullOrEmpty(folderPath))
            {
                return string.Empty;
            }

            return Uri.EscapeDataString(folderPath);
        }

        /// <summary>
        /// Opens the folder through the shell when it exists. Empty or missing paths are ignored
        /// without a message.
        /// </summary>
        public void Apply(string bPath)
        {
            if (string.IsNullOrEmpty(bPath) || !Directory.Exists(bPath))
            {
                return;
            }

            Process.Start(bPath);
        }

        /// <summary>
        /// Lets the page check a folder before calling Apply or DescribeFilter.
        /// </summary>
        public bool Matches(string bPath)
        {
            return Directory.Exists(bPath);
        }

        /// <summary>
        /// Asks the service to confirm the path on the UI thread, opens the path only on a yes, and
        /// reports the choice to the page in the dZm format.
        /// </summary>
        public string DescribeFilter(string bPath)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        // This Invoke overload passes bPath and this as arguments to
                        // depositService.Confirm on the UI thread and returns its result as
                        // object.
                        var zResult = (bool)Invoke(
                            new Func<string, IWin32Window, bool>(depositService.Confirm),
                            bPath,
                            this);

                        if (zResult)
                        {
                            Process.Start(bPath);
                        }

                        // bool.ToString gives "True" or "False", so it is lowered to give the
                        // script literals true and false.
                        var zJSCode = string.Format(
                            global::App.Resources.StringTable.dZm(),
                            zGuid.ToString(),
                            zResult.ToString().ToLower());

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYM(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                                global::App.Resources.StringTable.EYj(),
                                zGuid.ToString(),
                                "generic error");

                            webView.InvokeScript(zJSCode);
                        }
                    }
                );

            return zGuid.ToString();
        }

        /// <summary>
        /// Shows an open-file dialog for one existing .txt file, checked by OnFileDialogFileOk, and
        /// answers the page with the escaped file name, or null when the dialog is cancelled.
        /// </summary>
        public string ClearFilter()
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        // Stays null unless the user confirms the dialog. It is set inside the
                        // UI-thread lambda and read after Invoke returns.
                        string zFileName = null;
                        Invoke(
                            new Func<string>(
                                () =>
                                {
                                    using (var zOpenFileDialog = new OpenFileDialog())
                                    {
                                        zOpenFileDialog.Filter = "txt | *.txt";
                                        zOpenFileDialog.CheckFileExists = true;
                                        zOpenFileDialog.Multiselect = false;
                                        // The FileOk check runs before the dialog closes, so a
                                        // rejected file keeps the dialog open instead of returning
                                        // a bad name.
                                        zOpenFileDialog.FileOk += OnFileDialogFileOk;

                                        if (zOpenFileDialog.ShowDialog(this) == DialogResult.OK)
                                        {
                                            zFileName = zOpenFileDialog.FileName;
                                        }

                                        // Removed again before the dialog is disposed. Each
                                        // ClearFilter call therefore attaches the handler only to
                                        // its own dialog.
                                        zOpenFileDialog.FileOk -= OnFileDialogFileOk;
                                    }

                                    return zFileName;
                                }
                            ));

                        // A null name from a cancelled dialog is passed on as is, because
                        // Uri.EscapeDataString would throw on null.
                        if (!string.IsNullOrEmpty(zFileName))
                        {
                            zFileName = Uri.EscapeDataString(zFileName);
                        }

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            zFileName);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYN(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                )
                ;

            return zGuid.ToString();
        }

        /// <summary>
        /// Validates the chosen file while the dialog is still open. Setting Cancel keeps the
        /// dialog open after the warning, so the user can pick another file.
        /// </summary>
        private void OnFileDialogFileOk(object bSender, CancelEventArgs bEventArgs)
        {
            if (!(bSender is OpenFileDialog))
            {
                return;
            }

            var zOpenFileDialog = bSender as OpenFileDialog;

            if (string.IsNullOrEmpty(zOpenFileDialog.FileName))
            {
                global::App.Grid.MessageDialogs.ShowWarning(
                    this,
                    global::App.Resources.StringTable.ENe());

                bEventArgs.Cancel = true;
                return;
            }

            // The extension is lowered before the comparison, so "data.TXT" passes, while "data"
            // or "data.csv" shows the ENF warning.
            if (!Path.HasExtension(zOpenFileDialog.FileName)
                || Path.GetExtension(zOpenFileDialog.FileName).ToLower() != ".txt")
            {
                global::App.Grid.MessageDialogs.ShowWarning(
                    this,
                    global::App.Resources.StringTable.ENF());

                bEventArgs.Cancel = true;
                return;
            }

            // The file is parsed here so that one SpreadsheetReader cannot read is rejected before
            // ClearFilter ever returns its name.
            var zDepositData = new global::App.Messages.SpreadsheetReader();

            try
            {
                zDepositData.ValidateWorkbook(zOpenFileDialog.FileName);
            }
            catch (Exception ex)
            {
                // The warning combines ENf, a blank line, ENG, and the exception message formatted
                // through cS.
                System.Text.StringBuilder zStringBuilder = new System.Text.StringBuilder();

                zStringBuilder
                    .AppendLine(global::App.Resources.StringTable.ENf())
                    .AppendLine();

                zStringBuilder
                    .AppendLine(global::App.Resources.StringTable.ENG());

                zStringBuilder.AppendFormat(global::App.Resources.StringTable.cS(), ex.Message);

                global::App.Grid.MessageDialogs.ShowWarning(
                    this,
                    zStringBuilder.ToString());

                bEventArgs.Cancel = true;
                return;
            }
        }

        /// <summary>
        /// Unescapes the parameters and runs an import dialog on the UI thread, answering the page
        /// with whether it was confirmed. When bPrint is set, a document code is queued first, and
        /// the cache is reloaded after a confirmed import.
        /// </summary>
        public string FilterFlag(string bParameters, bool bPrint)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        // Queued on the pool thread before the import dialog opens. Because it is
                        // already queued, it is not undone when the user cancels the import.
                        if (bPrint)
                        {
                            QueueDocumentCode(global::App.Calendar2.DocumentCode.FC);
                        }

                        // The page sends the command URI-escaped, and it is decoded before being
                        // handed to the importer.
                        var zArithmeticCommand = System.Uri.UnescapeDataString(bParameters);

                        bool zResult = (bool)Invoke(
                            new Func<bool>(
                                () =>
                                {
                                    DepositImporter zImporter;

                                    // The same mode rule as the constructor: base-data mode passes
                                    // a null procedure id, and otherwise procedureId is passed.
                                    // Both branches use the shared DbConnectionManager connection,
                                    // not the service's connection.
                                    if (showBaseData)
                                    {
                                        zImporter = new DepositImporter(
                                            zArithmeticCommand,
                                            global::App.Data4.DbConnectionManager.Connection,
                                            showBaseData,
                                            bPrint,
                                            null);
                                    }
                                    else
                                    {
                                        zImporter = new DepositImporter(
                                            zArithmeticCommand,
                                            global::App.Data4.DbConnectionManager.Connection,
                                            showBaseData,
                                            bPrint,
                                            procedureId);
                                    }

                                    // The import form is modal to this form and is disposed after
                                    // it closes. Only an OK result counts as success.
                                    using (var zImportForm = new global::App.Messages.ImportForm(zImporter))
                                    {
                                        return zImportForm.ShowDialog(this) == DialogResult.OK;
                                    }
                                }
                            ));

                        // The cache is reloaded only when bPrint is set and the import was
                        // confirmed. Other imports leave the cached data as it was.
                        if (bPrint && zResult)
                        {
                            depositCache.Reload();
                        }

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            zResult);

                        webView.InvokeScript(zJSCode);
                    }
                )
                .ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYO(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");
                            
                            webView.InvokeScript(zJSCode);
                        }
                    }
                )
                ;

            return zGuid.ToString();
        }

        /// <summary>
        /// Returns the opposite of the demo-mode flag: false in demo mode and true otherwise.
        /// </summary>
        public bool IsEmpty()
        {
            return !global::AmaCore.FeatureFlags.IsDemoMode;
        }

        /// <summary>
        /// Shows bUrl as a warning on the UI thread and answers the page with true once the warning
        /// has returned.
        /// </summary>
        public string Encode(string bUrl)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        Action zAction = () =>
                        {
                            global::App.Grid.MessageDialogs.ShowWarning(this, bUrl);
                        };

                        Invoke(zAction);

                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            true);

                        webView.InvokeScript(zJSCode);
                    }
                );
            return zGuid.ToString();
        }

        /// <summary>
        /// Copies the template to a new file in the temp subfolder that DeleteTemporaryFiles later
        /// clears, then opens it. The page is answered with true even when the copy or the open
        /// failed, because those errors are reported separately through ShowError.
        /// </summary>
        public string GetDefault()
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        string zPath = null;
                        // The same message key is used for a failed copy and for a failed open.
                        string zBaseMessageResult = global::App.Resources.StringTable.EYo();

                        try
                        {
                            // The file name is the EYP format filled with the current local time,
                            // placed under the PJ() folder in the user's temp path.
                            zPath = Path.Combine(
                                Path.GetTempPath(),
                                global::App.Resources.StringTable.PJ(),
                                string.Format(

                                    global::App.Resources.StringTable.EYP(),

                                    DateTime.Now));

                            // CreateDirectory does nothing when the folder already exists, so
                            // repeated calls work without an extra check.
                            Directory.CreateDirectory(Path.GetDirectoryName(zPath));

                            File.Copy(
                                templateFilePath,
                                zPath);
                        }
                        catch (Exception ex)
                        {
                            ShowError(
                                zBaseMessageResult,
                                ex);
                        }

                        // When the copy step failed before zPath was set, File.Exists(null)
                        // returns false, and nothing is opened.
                        if (File.Exists(zPath))
                        {
                            try
                            {
                                Process.Start(zPath);
                            }
                            catch (Exception ex)
                            {
                                ShowError(
                                    zBaseMessageResult,
                                    ex);
                            }
                        }

                        // Sent on every path that does not throw before this line, so the page is
                        // not left waiting even after a reported failure.
                        var zJSCode = GARTARO.WebView2Adapter.JavascriptCodeHelper.GetJavascriptCode(
                            global::App.Resources.StringTable.CIg(),
                            zGuid.ToString(),
                            true);

                        webView.InvokeScript(zJSCode);
                    }
                );
            return zGuid.ToString();
        }

        /// <summary>
        /// Queues a save with three empty strings and the given document code. FilterFlag uses it
        /// with FC when printing.
        /// </summary>
        private void QueueDocumentCode(global::App.Calendar2.DocumentCode bAction)
        {
            global::App.Calendar2.ControlPersonCache.A().QueueSave(
                string.Empty,
                string.Empty,
                string.Empty,
                bAction);
        }

        /// <summary>
        /// Runs the temp-file cleanup on every close, including ClearAll's close.
        /// </summary>
        private void OnFormClosing(object bSender, FormClosingEventArgs bEventArgs)
        {
            DeleteTemporaryFiles();
        }

        /// <summary>
        /// Reads a JSON GUID list and JSON export options, and lets the service process them on the
        /// UI thread with the save path, signature and open-after-save flags. The page then gets
        /// the EYm script, which carries only the call GUID.
        /// </summary>
        public string FilterPair(string bRegistratorGUID, string bData)
        {
            var zGuid = Guid.NewGuid();

            Task.Run(
                    () =>
                    {
                        var zRegistratorGuids = Newtonsoft.Json.JsonConvert.DeserializeObject<List<Guid>>(bRegistratorGUID);
                        var zExportOptions = Newtonsoft.Json.JsonConvert.DeserializeObject<global::App.Shared.ExportOptions>(bData);

                        Invoke(
                            new Action(
                                () =>
                                {
                                    depositService.Process(
                                        zRegistratorGuids,
                                        this,
                                        zExportOptions.PathToSave,
                                        zExportOptions.AddSignature,
                                        zExportOptions.OpenAfterSave
                                        );
                                }));

                        // The reply carries no result value, only the GUID, because the page only
                        // needs to know that processing finished.
                        var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYm(),
                            zGuid.ToString());

                        webView.InvokeScript(zJSCode);
                    }
                ).ContinueWith(
                    t =>
                    {
                        if (t.IsFaulted)
                        {
                            ShowError(
                                global::App.Resources.StringTable.EYL(),
                                t.Exception.InnerException);

                            var zJSCode = string.Format(
                            global::App.Resources.StringTable.EYj(),
                            zGuid.ToString(),
                            "generic error");

                            webView.InvokeScript(zJSCode);
                        }
                    }
                );
            return zGuid.ToString();
        }

        /// <summary>
        /// Removes files whose names start with "list_of_receipts" from the PJ() temp folder, and
        /// removes the folder once it is empty. It never throws, so closing the form cannot fail
        /// because of it.
        /// </summary>
        private void DeleteTemporaryFiles()
        {
            try
            {
                string zTempDirectory = Path.Combine(Path.GetTempPath(), global::App.Resources.StringTable.PJ());
                if (Directory.Exists(zTempDirectory))
                {
                    foreach (string zFile in Directory.GetFiles(zTempDirectory))
                    {
                        // A file that cannot be deleted, for example one still open in another
                        // program, is skipped and stays in the folder.
                        if (Path.GetFileName(zFile).StartsWith("list_of_receipts"))
                        {
                            try
                            {
                                File.Delete(zFile);
                            }
                            catch { }
                        }
                    }

                    // The folder is deleted only when no files are left in it. Leftover files,
                    // including ones not matching the prefix, keep it in place.
                    if (!Directory.GetFiles(zTempDirectory).Any())
                    {
                        Directory.Delete(zTempDirectory);
                    }
                }
            }
            catch (DirectoryNotFoundException)
            {
            }
            catch (Exception ex)
            {
                Log.Error(global::App.Resources.StringTable.ENi(), ex);
            }
        }

        /// <summary>
        /// Disposes the designer container when disposing explicitly, then lets the base Form
        /// release the controls, including the web view.
        /// </summary>
        protected override void Dispose(bool bDisposing)
        {
            if (bDisposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(bDisposing);
        }

        /// <summary>
        /// Creates the web view filling a 900×581 fixed dialog centred on its parent, with the
        /// browser context menu and built-in error page turned off and console and runtime messages
        /// on. It hooks up Load, where navigation starts, and FormClosing, where temp files are
        /// cleared.
        /// </summary>
        private void InitializeComponent()
        {
            webView = new GARTARO.WebView2Adapter.UCWebView2Container();
            SuspendLayout();
            webView.AutoSize = true;
            webView.Dock = DockStyle.Fill;
            webView.IsAvailableBrowserWarnMessages = false;
            webView.IsAvailableConsoleMessages = true;
            webView.IsAvailableRuntimeErrorMessages = true;
            webView.IsBuiltInErrorPageEnabled = false;
            webView.IsWebBrowserContextMenuAvailable = false;
            webView.Location = new Point(0, 0);
            webView.Name = global::App.Resources.StringTable.bgf();
            webView.ObjectForScriptingName = global::App.Resources.StringTable.Byl();
            webView.Size = new Size(900, 581);
            webView.TabIndex = 0;
            webView.UserAgent = global::App.Resources.StringTable.ao();
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            AutoSize = true;
            ClientSize = new Size(900, 581);
            Controls.Add(webView);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = global::App.Resources.StringTable.ENJ();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = global::App.Resources.StringTable.ENj();
            FormClosing += OnFormClosing;
            Load += OnFormLoad;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
