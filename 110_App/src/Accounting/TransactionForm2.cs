/*
 * A modal dialog that loads a transactions file through a SettlementProcessor on a background
 * worker, shows the parsed entries in a read-only grid, and lets the user edit them before
 * importing. When the form is shown, it either reloads a path handed in through ShowPendingFile or
 * opens the file picker. Both routes go through RunWorker, which pumps messages until the worker
 * ends and then dispatches to ShowLoadedData, ShowLoadError or ShowCancelled. The processor owns
 * the entries list, and the DataSet is filled from it row for row, so grid row index doubles as
 * entry index. The import buttons set OK or Yes on success, and the retry button sets Retry.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AmaCore;
using App.Reports;
using App.Resources;
using App.Views3;
using Dialogs2;

namespace Accounting
{
    /// <summary>
    /// Every load, edit and import step reads the processor's current Entries, Reference and
    /// Candidates, so the grid is only valid after a completed load.
    /// </summary>
    public class TransactionForm2 : Form
    {
        /// <summary>
        /// Entity id passed on to the payment service, the importer and the statement built for the
        /// editor.
        /// </summary>
        private Guid entityId;
        private Guid ownerId;
        /// <summary>
        /// Replaced by a fresh DataSet on each load outcome; its single table is what the grid
        /// binds to.
        /// </summary>
        private System.Data.DataSet transactionsData = new System.Data.DataSet();

        /// <summary>
        /// Holds the parsed entries and reference data shared by the worker thread and the UI
        /// thread.
        /// </summary>
        private SettlementProcessor processor;
        private readonly IShellWindow shellWindow;

        private PaymentService paymentService;

        /// <summary>
        /// Writes the shown entries against the matched reference node when an import button is
        /// clicked.
        /// </summary>
        private RecordImporter importer;
        /// <summary>
        /// Non-empty only after ShowPendingFile; FormShown and CheckPendingHint branch on it.
        /// </summary>
        private string pendingFilePath;
        /// <summary>
        /// Static, so the hint message in CheckPendingHint appears at most once for all instances
        /// of this form in the process.
        /// </summary>
        private static bool showPendingHint = true;
        private System.ComponentModel.IContainer components;
        private Label statementLabel;
        private Label fileLabel;
        private TextBox filePathTextBox;
        private Label hintLabel;

        private DataGridView transactionsGrid;
        internal Button ImportButton;
        internal Button CancelButton;
        internal OpenFileDialog FileDialog;
        private Button browseButton;
        private Label summaryLabel;
        internal Button editButton;
        internal Button reviewButton;
        private Label statusLabel;
        private Panel loadingPanel;
        private Label loadingLabel;
        private TextBox statementTextBox;
        private TableLayoutPanel mainLayout;
        private TableLayoutPanel headerLayout;
        private TableLayoutPanel summaryLayout;
        private TableLayoutPanel toolbarLayout;
        private Panel gridPanel;
        private TableLayoutPanel footerLayout;
        private TableLayoutPanel buttonsLayout;
        private Button importAndContinueButton;
        /// <summary>
        /// Public so the caller can read the user's choice after the dialog closes; it is made
        /// visible only in pending-file mode.
        /// </summary>
        public CheckBox DontShowAgainCheckBox;
        private Button retryButton;

        private readonly Image browseImage = ImageResources.LoadIcon(StringTable.Csa());
        /// <summary>
        /// Foreground colour for positive amounts in ColorAmounts; expenseColor is used for zero
        /// and negative amounts.
        /// </summary>
        private readonly Color incomeColor = System.Drawing.Color.FromArgb(255, 60, 120, 60);
        private readonly Color expenseColor = System.Drawing.Color.FromArgb(255, 130, 40, 40);

        /// <summary>
        /// The payment service is created first because the processor is built on top of it.
        /// </summary>
        public TransactionForm2(Guid parent, Guid entity, IDbConnection connection, IShellWindow shell)
        {
            InitializeComponent();

            entityId = entity;
            ownerId = parent;

            paymentService = new PaymentService(connection, entity, parent);

            var windowOpen = shell.IsWindowOpen();
            // The importer's last argument is true only when the shell reports its window open and
            // the app config enables CheckUpdatesOnStart.
            importer = new RecordImporter(connection, entity, parent, windowOpen && AppConfig.Instance().CheckUpdatesOnStart);

            processor = new SettlementProcessor(paymentService, entityId, shell);

            shellWindow = shell;
        }

        /// <summary>
        /// Binds an empty table on load so the grid already has its configured columns before any
        /// file is read.
        /// </summary>
        private void FormLoaded(object sender, EventArgs e)
        {
            browseButton.Image = browseImage;

            transactionsData = CreateDataSet();

            BindGrid();
        }

        /// <summary>
        /// Must be called before the form is shown, because FormShown decides between reloading and
        /// browsing by whether pendingFilePath is set. The text box gets a fixed string instead of
        /// the path.
        /// </summary>
        public void ShowPendingFile(string filePath)
        {
            filePathTextBox.Text = StringTable.CsB();
            pendingFilePath = filePath;
            importAndContinueButton.Visible = true;
            DontShowAgainCheckBox.Visible = true;
        }

        /// <summary>
        /// Same clearing steps as a browse, but the work runs through ReloadFileWork, which uses
        /// the processor's alternate-reference path.
        /// </summary>
        private void ReloadPendingFile()
        {
            browseButton.Enabled = false;
            transactionsData?.Clear();
            transactionsGrid.DataSource = null;
            summaryLabel.Visible = false;

            ShowLoading(StringTable.Csb());

            RunWorker(ReloadFileWork, pendingFilePath);
        }

        /// <summary>
        /// Runs directly from FormShown when there is no pending file. If the picker is cancelled,
        /// nothing is cleared and the form stays open with whatever was loaded before.
        /// </summary>
        private void BrowseButtonClick(object sender, EventArgs e)
        {
            if (String.IsNullOrEmpty(FileDialog.InitialDirectory))
            {
                FileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }

            var result = FileDialog.ShowDialog(this);

            if (result != DialogResult.OK)
            {
                return;
            }

            retryButton.Visible = false;

            filePathTextBox.Text = FileDialog.FileName;

            if (String.IsNullOrEmpty(filePathTextBox.Text.Trim()))
            {
                MessageDisplay.ShowInformation(this, StringTable.CsC());
                return;
            }

            transactionsData?.Clear();
            transactionsGrid.DataSource = null;
            summaryLabel.Visible = false;

            ShowLoading(StringTable.Csb());

            // Remembers the chosen folder for the next browse and clears the name so the picker
            // does not preselect the old file.
            FileDialog.InitialDirectory = System.IO.Path.GetDirectoryName(filePathTextBox.Text);
            FileDialog.FileName = string.Empty;

            RunWorker(LoadFileWork, filePathTextBox.Text);
        }

        /// <summary>
        /// Blocks the caller until the worker finishes while keeping the UI responsive. The session
        /// shows progress, and its cancel action calls CancelAsync. Progress and completion events
        /// are raised on the UI thread through the message pump in the loop below, so
        /// WorkerCompleted runs before this method returns.
        /// </summary>
        private void RunWorker(DoWorkEventHandler work, Object argument)
        {
            using (IDocumentSession session = LogForm.Create())
            {
                var worker = new BackgroundWorker();

                try
                {
                    worker.WorkerReportsProgress = true;
                    worker.WorkerSupportsCancellation = true;
                    worker.DoWork += work;

                    var completed = CreateCompletedHandler(session);
                    worker.RunWorkerCompleted += completed;

                    var progress = CreateProgressHandler(session);

                    // The session is opened before the worker starts so that the first progress
                    // message has somewhere to go.
                    session.Open(StringTable.Csc(), true, this);

                    var cancel = new Action(() => { worker.CancelAsync(); });

                    session.Finished(cancel);

                    worker.ProgressChanged += progress;

                    worker.RunWorkerAsync(argument);

                    // IsBusy stays true until the completion callback has been delivered on the UI
                    // thread, so this loop keeps pumping until the completion handler has run.
                    while (worker.IsBusy)
                    {
                        Application.DoEvents();
                    }

                    session.Finished2(cancel);

                    // Handlers are detached before disposal so the worker keeps no references to
                    // this form or the session.
                    worker.DoWork -= work;
                    worker.RunWorkerCompleted -= completed;
                    worker.ProgressChanged -= progress;
                }
                finally
                {
                    if (worker != null)
                        worker.Dispose();
                }
            }
        }

        /// <summary>
        /// Runs on the worker thread. The processor reports progress through the report callback
        /// and polls isCancelled itself.
        /// </summary>
        private void LoadFileWork(Object sender, DoWorkEventArgs e)
        {
            var worker = sender as BackgroundWorker;
            if (worker == null)
                return;

            string filePath = e.Argument.ToString();

            Action<string> report = null;
            if (worker.WorkerReportsProgress)
            {
                // The message is passed as UserState with percent 0; CreateProgressHandler reads
                // only the UserState.
                report = message => { worker.ReportProgress(0, message.ToString()); };
            }

            Func<bool> isCancelled = () => worker.CancellationPending;

            processor.ProcessByReference(filePath, report, isCancelled);

            // Checked after processing returns, so a cancel requested late still marks the run as
            // cancelled even if the processor finished.
            if (isCancelled())
                e.Cancel = true;
        }

        /// <summary>
        /// Same protocol as LoadFileWork, but calls ProcessByAlternateReference on the pending
        /// path.
        /// </summary>
        private void ReloadFileWork(Object sender, DoWorkEventArgs e)
        {
            var worker = sender as BackgroundWorker;
            if (worker == null)
                return;

            Action<string> report = null;
            if (worker.WorkerReportsProgress)
            {
                report = message => { worker.ReportProgress(0, message.ToString()); };
            }

            Func<bool> isCancelled = () => worker.CancellationPending;

            var filePath = e.Argument.ToString();

            processor.ProcessByAlternateReference(filePath, report, isCancelled);

            if (isCancelled())
                e.Cancel = true;
        }

        /// <summary>
        /// Pumps messages for 200 ms before closing the session, then hands off to WorkerCompleted.
        /// It runs on the UI thread.
        /// </summary>
        private RunWorkerCompletedEventHandler CreateCompletedHandler(IDocumentSession session)
        {
            return (sender, e) =>
            {
                Wait(200);

                session.Close2();

                WorkerCompleted(sender, e);
            };
        }

        /// <summary>
        /// An error takes precedence over cancellation: if DoWork threw, the load-error path runs
        /// even if a cancel was also requested.
        /// </summary>
        private void WorkerCompleted(Object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                ShowLoadError(e.Error);
                return;
            }
            else if (e.Cancelled)
            {
                ShowCancelled();
            }
            else
            {
                ShowLoadedData();
            }
        }

        /// <summary>
        /// Forwards only non-null progress messages to the session; percentage values are ignored.
        /// </summary>
        private ProgressChangedEventHandler CreateProgressHandler(IDocumentSession session)
        {
            return (sender, e) =>
            {
                string message = e.UserState?.ToString();
                if (message != null) session.Save(message);
            };
        }

        /// <summary>
        /// Busy-waits while pumping messages. A negative value returns at once, and zero skips the
        /// loop.
        /// </summary>
        private void Wait(int milliseconds)
        {
            if (milliseconds < 0)
                return;

            var stopwatch = System.Diagnostics.Stopwatch.StartNew();
            while (stopwatch.ElapsedMilliseconds < milliseconds)
            {
                Application.DoEvents();
            }
            stopwatch.Stop();
        }

        /// <summary>
        /// There are three outcomes. If no candidate matches the reference, or the match has an
        /// empty ParentId, a warning is shown and the form closes. If there is a linked node with
        /// no entries, an info message is shown and the grid stays unbound. Otherwise the grid is
        /// bound and styled. BindGrid must come before ColorAmounts and UpdateStates, because both
        /// walk grid rows.
        /// </summary>
        private void ShowLoadedData()
        {
            transactionsData = CreateDataSet();

            FillDataSet(transactionsData, processor.Entries());

            ReferenceNode node = FindReferenceNode();

            if (node != null)
            {
                if (node.ParentId() != Guid.Empty)
                {
                    var kindLabel = processor.GetKindLabel(node.Owner());

                    statementTextBox.Text = string.Format(StringTable.CsD(), node.Code(), node.Label(), kindLabel);
                    summaryLabel.Text = processor.BuildSummary();
                    summaryLabel.Visible = true;

                    if (transactionsData != null && transactionsData.Tables[0].Rows.Count > 0)
                    {
                        BindGrid();
                        ColorAmounts();
                        UpdateStates();
                        // HideLoading runs after binding so that the import and review buttons are
                        // enabled from the new row count.
                        HideLoading();

                        CheckPendingHint(node.Code());
                    }
                    else
                    {
                        HideLoading();
                        MessageDisplay.ShowInformation(this, StringTable.Csd());
                    }
                }
                else
                {
                    ShowStatementNotLinked();
                    HideLoading();
                    Close();
                }
            }
            else
            {
                ShowStatementNotFound();
                HideLoading();
                Close();
            }
        }

        /// <summary>
        /// Applies only to a file picked by browsing. The retry button is shown on every match, but
        /// the message box appears only once per process because of the static flag.
        /// </summary>
        private void CheckPendingHint(string code)
        {
            if (String.IsNullOrEmpty(pendingFilePath) && code.ToUpper().Contains(StringTable.CsE()))
            {
                retryButton.Visible = true;

                if (showPendingHint)
                {
                    showPendingHint = false;

                    MessageDisplay.ShowInformation(this, StringTable.Cse());
                }
            }
        }

        /// <summary>
        /// The new empty DataSet is not bound; the grid was unbound before loading, so it stays
        /// empty and HideLoading disables import and review.
        /// </summary>
        private void ShowLoadError(Exception exception)
        {
            transactionsData = CreateDataSet();

            FillDataSet(transactionsData, new List<Transaction2>());

            MessageDisplay.ShowExceptionDialog(StringTable.CsF(), exception, null);
            HideLoading();
        }

        /// <summary>
        /// Also clears both path and statement text boxes, so the form returns to its pre-load
        /// look.
        /// </summary>
        private void ShowCancelled()
        {
            transactionsData = CreateDataSet();

            FillDataSet(transactionsData, new List<Transaction2>());

            filePathTextBox.Text = string.Empty;
            statementTextBox.Text = string.Empty;
            HideLoading();
        }

        /// <summary>
        /// Centres the overlay over the grid using integer division. For example, a grid of 962×497
        /// and a panel of 325×104 give Top = 248 − 52 = 196 and Left = 481 − 162 = 319.
        /// </summary>
        private void ShowLoading(string text)
        {
            transactionsGrid.Enabled = false;
            CancelButton.Enabled = false;
            reviewButton.Enabled = false;
            ImportButton.Enabled = false;
            browseButton.Enabled = false;
            filePathTextBox.Enabled = false;

            loadingPanel.Top = transactionsGrid.Height / 2 - loadingPanel.Height / 2;
            loadingPanel.Left = transactionsGrid.Width / 2 - loadingPanel.Width / 2;

            loadingLabel.Text = text;
            loadingLabel.Top = loadingPanel.Height / 2 - loadingLabel.Height / 2;
            loadingLabel.Left = loadingPanel.Width / 2 - loadingLabel.Width / 2;

            loadingPanel.Visible = true;
        }

        /// <summary>
        /// Button states are derived from the grid itself, so an unbound grid leaves import, review
        /// and edit disabled.
        /// </summary>
        private void HideLoading()
        {
            loadingPanel.Visible = false;
            ImportButton.Enabled = transactionsGrid.Rows.Count > 0;
            reviewButton.Enabled = transactionsGrid.Rows.Count > 0;
            editButton.Enabled = transactionsGrid.SelectedRows.Count > 0;
            transactionsGrid.Enabled = true;
            browseButton.Enabled = true;
            CancelButton.Enabled = true;
            filePathTextBox.Enabled = true;
        }

        /// <summary>
        /// Two paragraphs, each formatted with the processor's reference, separated by a blank
        /// line; ShowStatementNotLinked differs only in the two middle strings.
        /// </summary>
        private void ShowStatementNotFound()
        {
            System.Text.StringBuilder message = new System.Text.StringBuilder();

            message.AppendFormat(StringTable.Csf(), processor.Reference());
            message.Append(StringTable.CsG());

            message.AppendLine();
            message.AppendLine();

            message.AppendFormat(StringTable.Csg(), processor.Reference());
            message.Append(StringTable.CsH());

            MessageDisplay.ShowWarning(this, message.ToString());
        }

        private void ShowStatementNotLinked()
        {
            System.Text.StringBuilder message = new System.Text.StringBuilder();

            message.AppendFormat(StringTable.Csf(), processor.Reference());
            message.Append(StringTable.Csh());

            message.AppendLine();
            message.AppendLine();

            message.AppendFormat(StringTable.CsI(), processor.Reference());
            message.Append(StringTable.CsH());

            MessageDisplay.ShowWarning(this, message.ToString());
        }

        /// <summary>
        /// An empty grid gives a warning and keeps the form open. Otherwise the form closes in
        /// every case. DialogResult becomes OK only if the import succeeds, and a missing node or
        /// an exception leaves it unset.
        /// </summary>
        private void ImportButtonClick(Object sender, EventArgs e)
        {
            if (transactionsGrid.Rows.Count == 0)
            {
                MessageDisplay.ShowWarning(this, StringTable.Csi());
                return;
            }

            var node = FindReferenceNode();

            if (node != null)
            {
                try
                {
                    importer.ImportInTransaction(processor.Entries(), node);

                    DialogResult = DialogResult.OK;
                }
                catch (Exception exception)
                {
                    MessageDisplay.ShowExceptionDialog(exception.Message, exception, null);
                }
            }

            Close();
        }

        /// <summary>
        /// Same flow as ImportButtonClick, but it returns Yes so the caller can tell the two
        /// buttons apart, and an empty grid returns silently.
        /// </summary>
        private void ImportAndContinueClick(Object sender, EventArgs e)
        {
            if (transactionsGrid.Rows.Count == 0)
            {
                return;
            }

            var node = FindReferenceNode();

            if (node != null)
            {
                try
                {
                    importer.ImportInTransaction(processor.Entries(), node);

                    DialogResult = DialogResult.Yes;
                }
                catch (Exception exception)
                {
                    MessageDisplay.ShowExceptionDialog(exception.Message, exception, null);
                }
            }

            Close();
        }

        /// <summary>
        /// The single table has nine columns: the date is DateTime, the state is int, and the rest
        /// are strings. Column names come from the string table and must match the names used in
        /// FillDataSet, SetupColumns, UpdateState and RefreshRows.
        /// </summary>
        public DataSet CreateDataSet()
        {
            var dataSet = new DataSet();
            var table = new DataTable(StringTable.CsJ());
            dataSet.Reset();
            table.Columns.Add(StringTable.bly(), typeof(DateTime));
            table.Columns.Add(StringTable.CachedString957(), typeof(string));
            table.Columns.Add(StringTable.bPZ(), typeof(string));
            table.Columns.Add(StringTable.Ks(), typeof(string));
            table.Columns.Add(StringTable.Csj(), typeof(string));
            table.Columns.Add(StringTable.CachedString773(), typeof(int));
            table.Columns.Add(StringTable.CsK(), typeof(string));
            table.Columns.Add(StringTable.Csk(), typeof(string));
            table.Columns.Add(StringTable.CsL(), typeof(string));
            dataSet.Tables.Add(table);
            return dataSet;
        }

        /// <summary>
        /// Adds one row per entry in list order, which keeps row index equal to entry index. The
        /// status column is left empty here and filled later by UpdateState.
        /// </summary>
        private void FillDataSet(DataSet dataSet, List<Transaction2> entries)
        {
            DataRow row = dataSet.Tables[StringTable.CsJ()].NewRow();

            foreach (var entry in entries)
            {
                row[StringTable.CachedString957()] = entry.Payee();
                row[StringTable.Csj()] = entry.Memo();
                // Falls back to the category when the source is null, empty or whitespace;
                // RefreshRows repeats this rule.
                row[StringTable.Ks()] = !String.IsNullOrWhiteSpace(entry.Source()) ? entry.Source() : entry.Category();
                row[StringTable.bly()] = entry.DueDate();
                // Unpaid entries are shown negated. For example, an unpaid 50 becomes -50 and a
                // paid 50 stays 50. The text is formatted with the invariant culture and then
                // passed through two replacements in order.
                var amount = entry.IsPaid() ? entry.Amount() : (-1 * entry.Amount());
                row[StringTable.bPZ()] = amount.ToString(StringTable.sq(), System.Globalization.CultureInfo.InvariantCulture)
                                               .Replace(StringTable.Pf(), StringTable.d())
                                               .Replace(StringTable.BJ(), StringTable.Pf());
                row[StringTable.CachedString773()] = (int)entry.State();
                row[StringTable.CsK()] = string.Empty;
                row[StringTable.Csk()] = entry.Tag();
                row[StringTable.CsL()] = entry.Label();

                dataSet.Tables[StringTable.CsJ()].Rows.Add(row);
                row = dataSet.Tables[StringTable.CsJ()].NewRow();
            }
        }

        /// <summary>
        /// Any failure while styling or binding is rethrown as a new Exception carrying a
        /// string-table message, with the cause as its inner exception.
        /// </summary>
        private void BindGrid()
        {
            try
            {
                transactionsGrid.DefaultCellStyle.Font = new System.Drawing.Font(StringTable.bs(), 9.25F);

                transactionsGrid.RowHeadersWidth = 23;
                transactionsGrid.ColumnHeadersHeight = 43;
                transactionsGrid.RowHeadersDefaultCellStyle.Font = new System.Drawing.Font(StringTable.bs(), 9.75F);
                transactionsGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Raised;
                transactionsGrid.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Raised;
                transactionsGrid.DataSource = transactionsData.Tables[StringTable.CsJ()];
                // Must follow the DataSource assignment, because the columns it looks up are
                // generated from the bound table.
                SetupColumns();
            }
            catch (Exception exception)
            {
                throw new Exception(StringTable.Csl(), exception);
            }
        }

        /// <summary>
        /// All generated columns are hidden and made unsortable first, then six are shown at
        /// display indices 1 to 6. Turning sorting off keeps grid rows in entry order, which
        /// index-based lookups rely on. The three fill columns split the remaining width by the
        /// weights 0.33, 0.33 and 0.34.
        /// </summary>
        private void SetupColumns()
        {
            foreach (DataGridViewColumn column in transactionsGrid.Columns)
            {
                column.Visible = false;
                column.SortMode = DataGridViewColumnSortMode.NotSortable;
            }

            {
                var dateColumn = transactionsGrid.Columns[StringTable.bly()];
                ShowColumn(dateColumn, StringTable.BCS(), 1, DataGridViewContentAlignment.TopCenter);
                dateColumn.Width = 74;

                {
                    var payeeColumn = transactionsGrid.Columns[StringTable.CachedString957()];
                    ShowColumn(payeeColumn, StringTable.CsM(), 2, DataGridViewContentAlignment.TopCenter);
                    payeeColumn.Width = 74;

                    {
                        var amountColumn = transactionsGrid.Columns[StringTable.bPZ()];
                        ShowColumn(amountColumn, StringTable.Bco(), 3, DataGridViewContentAlignment.TopRight);
                        amountColumn.Width = 110;

                        {
                            var sourceColumn = transactionsGrid.Columns[StringTable.Ks()];
                            ShowColumn(sourceColumn, StringTable.avc(), 4, DataGridViewContentAlignment.TopLeft);
                            sourceColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                            sourceColumn.FillWeight = 0.33F;
                        }

                        {
                            var memoColumn = transactionsGrid.Columns[StringTable.Csj()];
                            ShowColumn(memoColumn, StringTable.Csm(), 5, DataGridViewContentAlignment.TopLeft);
                            memoColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                            memoColumn.FillWeight = 0.33F;
                        }
                    }
                }
            }

            {
                var stateColumn = transactionsGrid.Columns[StringTable.CsK()];
                ShowColumn(stateColumn, StringTable.CsN(), 6, DataGridViewContentAlignment.TopLeft);
                stateColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                stateColumn.FillWeight = 0.34F;
            }
        }

        /// <summary>
        /// Every shown column is read-only, with its header centred and its cells aligned as given.
        /// </summary>
        private void ShowColumn(DataGridViewColumn column, string headerText, int displayIndex, DataGridViewContentAlignment alignment)
        {
            column.Visible = true;
            column.HeaderText = headerText;
            column.DisplayIndex = displayIndex;
            column.ReadOnly = true;
            column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
            column.DefaultCellStyle.Alignment = alignment;
        }

        /// <summary>
        /// Parses the displayed amount text with the current culture. A value above zero gets the
        /// income colour, and zero or a negative value gets the expense colour. Cells that do not
        /// parse keep the default style.
        /// </summary>
        private void ColorAmounts()
        {
            foreach (DataGridViewRow row in transactionsGrid.Rows)
            {
                double amount;
                if (double.TryParse(row.Cells[StringTable.bPZ()].Value.ToString(), out amount))
                {
                    if (amount > 0)
                    {
                        row.Cells[StringTable.bPZ()].Style.ForeColor = incomeColor;
                        row.Cells[StringTable.bPZ()].Style.SelectionForeColor = incomeColor;
                    }
                    else
                    {
                        row.Cells[StringTable.bPZ()].Style.ForeColor = expenseColor;
                        row.Cells[StringTable.bPZ()].Style.SelectionForeColor = expenseColor;
                    }
                }
            }
        }

        private void UpdateStates()
        {
            foreach (DataGridViewRow row in transactionsGrid.Rows)
            {
                UpdateState(row);
            }
        }

        /// <summary>
        /// Only rows whose state cell holds an integer are styled. The style comes from the entry
        /// at the same index, and a null style leaves the status cell unchanged.
        /// </summary>
        private void UpdateState(DataGridViewRow row)
        {
            int state = 0;

            if (int.TryParse(row.Cells[StringTable.CachedString773()].Value.ToString(), out state))
            {
                int index = row.Index;
                var style = MessageBuilder.Build(processor.Entries()[index]);

                if (style != null)
                {
                    row.Cells[StringTable.CsK()].Value = style.Text;
                    row.Cells[StringTable.CsK()].Style.BackColor = style.BackColor;
                    row.Cells[StringTable.CsK()].Style.ForeColor = style.TextColor;
                    row.Cells[StringTable.CsK()].Style.SelectionBackColor = style.BackColor;
                    row.Cells[StringTable.CsK()].Style.SelectionForeColor = style.TextColor;
                }
            }
        }

        /// <summary>
        /// The grid allows single selection only, so the first selected row is the only one.
        /// </summary>
        private void EditButtonClick(Object sender, EventArgs e)
        {
            if (transactionsGrid.SelectedRows.Count > 0)
            {
                int index = transactionsGrid.SelectedRows[0].Index;
                EditTransaction(index);
                RefreshRows();
            }
        }

        /// <summary>
        /// A row index of -1 is the column header, so header double-clicks are ignored.
        /// </summary>
        private void GridCellDoubleClick(Object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex == -1)
            {
                return;
            }

            int index = e.RowIndex;

            EditTransaction(index);
            RefreshRows();
        }

        /// <summary>
        /// Returns without opening anything when the matched node's Id or ParentId is empty.
        /// Otherwise it builds a Statement from the payment service, the entries, the starting
        /// index, the node, the shell and the processor's allocated and reserved values, and shows
        /// the editor modally.
        /// </summary>
        private void EditTransaction(int index)
        {
            ReferenceNode node = FindReferenceNode();

            if (node.Id() == Guid.Empty || node.ParentId() == Guid.Empty)
            {
                return;
            }

            var entries = processor.Entries();

            var statement = new Statement();
            statement.SetHeader(paymentService);
            statement.SetLines(entries);
            statement.SetIndex(index);
            statement.SetId(entityId);
            statement.SetOptions(node);
            statement.SetContext(shellWindow);
            statement.SetDebits(processor.Allocated());
            statement.SetCredits(processor.Reserved());

            using (var editor = new TransactionEditorForm(statement))
            {
                editor.ShowDialog(this);
            }
        }

        /// <summary>
        /// Returns the first candidate whose label equals the current reference, or null when there
        /// are no candidates or none match.
        /// </summary>
        private ReferenceNode FindReferenceNode()
        {
            var reference = processor.Reference();
            return processor.Candidates()?.FirstOrDefault(node => node.Label() == reference);
        }

        /// <summary>
        /// Rewrites the state and source cells by index from the current entries, restyles each
        /// grid row and refreshes the summary. It assumes the entry count still equals the row
        /// count.
        /// </summary>
        private void RefreshRows()
        {
            for (int index = 0; index < processor.Entries().Count; index++)
            {
                var entry = processor.Entries()[index];
                transactionsData.Tables[0].Rows[index][StringTable.CachedString773()] = (int)entry.State();
                transactionsData.Tables[0].Rows[index][StringTable.Ks()] = !String.IsNullOrWhiteSpace(entry.Source()) ? entry.Source() : entry.Category();
                UpdateState(transactionsGrid.Rows[index]);
            }

            summaryLabel.Text = processor.BuildSummary();
        }

        /// <summary>
        /// Opens the editor at the first entry, so the user can step through from the top.
        /// </summary>
        private void ReviewButtonClick(Object sender, EventArgs e)
        {
            if (transactionsGrid.Rows.Count == 0)
            {
                return;
            }

            EditTransaction(0);

            RefreshRows();
        }

        /// <summary>
        /// Runs once the form is visible, so the picker or the progress session opens over the
        /// dialog rather than before it.
        /// </summary>
        private void FormShown(Object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(pendingFilePath))
            {
                ReloadPendingFile();
            }
            else
            {
                BrowseButtonClick(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Closes with Retry and no import, leaving the caller to decide what to do next.
        /// </summary>
        private void RetryButtonClick(Object sender, EventArgs e)
        {
            DialogResult = DialogResult.Retry;
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout: header rows for statement and file path, then the summary, a toolbar,
        /// the grid with its overlay, a footer and the buttons row. The cancel button carries
        /// DialogResult.Cancel, and the Load and Shown handlers are attached here.
        /// </summary>
        private void InitializeComponent()
        {
            DataGridViewCellStyle headerStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle cellStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle rowHeaderStyle = new DataGridViewCellStyle();
            statementLabel = new Label();
            fileLabel = new Label();
            filePathTextBox = new TextBox();
            hintLabel = new Label();
            transactionsGrid = new DataGridView();
            ImportButton = new Button();
            CancelButton = new Button();
            editButton = new Button();
            FileDialog = new OpenFileDialog();
            browseButton = new Button();
            summaryLabel = new Label();
            reviewButton = new Button();
            statusLabel = new Label();
            loadingPanel = new Panel();
            loadingLabel = new Label();
            statementTextBox = new TextBox();
            mainLayout = new TableLayoutPanel();
            headerLayout = new TableLayoutPanel();
            summaryLayout = new TableLayoutPanel();
            toolbarLayout = new TableLayoutPanel();
            gridPanel = new Panel();
            footerLayout = new TableLayoutPanel();
            retryButton = new Button();
            buttonsLayout = new TableLayoutPanel();
            importAndContinueButton = new Button();
            DontShowAgainCheckBox = new CheckBox();
            ((ISupportInitialize)transactionsGrid).BeginInit();
            loadingPanel.SuspendLayout();
            mainLayout.SuspendLayout();
            headerLayout.SuspendLayout();
            summaryLayout.SuspendLayout();
            toolbarLayout.SuspendLayout();
            gridPanel.SuspendLayout();
            footerLayout.SuspendLayout();
            buttonsLayout.SuspendLayout();
            SuspendLayout();
            statementLabel.AutoSize = true;
            statementLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            statementLabel.Location = new Point(0, 4);
            statementLabel.Margin = new Padding(0, 4, 3, 0);
            statementLabel.Name = StringTable.Csn();
            statementLabel.Size = new Size(96, 13);
            statementLabel.TabIndex = 0;
            statementLabel.Text = StringTable.CsO();
            fileLabel.AutoSize = true;
            fileLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            fileLabel.Location = new Point(0, 34);
            fileLabel.Margin = new Padding(0, 4, 3, 0);
            fileLabel.Name = StringTable.Cso();
            fileLabel.Size = new Size(83, 13);
            fileLabel.TabIndex = 1;
            fileLabel.Text = StringTable.CsP();
            filePathTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            filePathTextBox.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            filePathTextBox.Location = new Point(102, 30);
            filePathTextBox.Margin = new Padding(3, 0, 3, 0);
            filePathTextBox.Name = StringTable.Csp();
            filePathTextBox.ReadOnly = true;
            filePathTextBox.Size = new Size(832, 21);
            filePathTextBox.TabIndex = 4;
            filePathTextBox.TabStop = false;
            hintLabel.AutoSize = true;
            hintLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            hintLabel.Location = new Point(0, 4);
            hintLabel.Margin = new Padding(0, 4, 3, 0);
            hintLabel.Name = StringTable.CsQ();
            hintLabel.Size = new Size(494, 13);
            hintLabel.TabIndex = 217;
            hintLabel.Text = StringTable.Csq();
            transactionsGrid.AllowUserToAddRows = false;
            transactionsGrid.AllowUserToDeleteRows = false;
            transactionsGrid.AllowUserToResizeColumns = false;
            transactionsGrid.AllowUserToResizeRows = false;
            transactionsGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;
            headerStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            headerStyle.BackColor = SystemColors.Control;
            headerStyle.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            headerStyle.ForeColor = SystemColors.WindowText;
            headerStyle.SelectionBackColor = SystemColors.Control;
            headerStyle.SelectionForeColor = SystemColors.HighlightText;
            headerStyle.WrapMode = DataGridViewTriState.True;
            transactionsGrid.ColumnHeadersDefaultCellStyle = headerStyle;
            transactionsGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            cellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            cellStyle.BackColor = SystemColors.Window;
            cellStyle.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            cellStyle.ForeColor = SystemColors.ControlText;
            cellStyle.SelectionBackColor = Color.FromArgb(230, 230, 230);
            cellStyle.SelectionForeColor = SystemColors.ControlText;
            cellStyle.WrapMode = DataGridViewTriState.True;
            transactionsGrid.DefaultCellStyle = cellStyle;
            transactionsGrid.Dock = DockStyle.Fill;
            transactionsGrid.EditMode = DataGridViewEditMode.EditProgrammatically;
            transactionsGrid.EnableHeadersVisualStyles = false;
            transactionsGrid.GridColor = Color.FromArgb(200, 200, 200);
            transactionsGrid.Location = new Point(0, 0);
            transactionsGrid.Margin = new Padding(0);
            transactionsGrid.MultiSelect = false;
            transactionsGrid.Name = StringTable.CsR();
            transactionsGrid.ReadOnly = true;
            rowHeaderStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            rowHeaderStyle.BackColor = SystemColors.ControlLight;
            rowHeaderStyle.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            rowHeaderStyle.ForeColor = SystemColors.WindowText;
            rowHeaderStyle.SelectionBackColor = SystemColors.ControlLight;
            rowHeaderStyle.SelectionForeColor = SystemColors.HighlightText;
            rowHeaderStyle.WrapMode = DataGridViewTriState.True;
            transactionsGrid.RowHeadersDefaultCellStyle = rowHeaderStyle;
            transactionsGrid.RowHeadersVisible = false;
            transactionsGrid.RowHeadersWidth = 23;
            transactionsGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            transactionsGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            transactionsGrid.ShowEditingIcon = false;
            transactionsGrid.Size = new Size(962, 497);
            transactionsGrid.TabIndex = 218;
            transactionsGrid.TabStop = false;
            transactionsGrid.VirtualMode = true;
            transactionsGrid.CellDoubleClick += new DataGridViewCellEventHandler(GridCellDoubleClick);
            ImportButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            ImportButton.Enabled = false;
            ImportButton.FlatStyle = FlatStyle.System;
            ImportButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            ImportButton.Location = new Point(685, 0);
            ImportButton.Margin = new Padding(10, 0, 0, 0);
            ImportButton.Name = StringTable.LK();
            ImportButton.Size = new Size(171, 24);
            ImportButton.TabIndex = 6;
            ImportButton.Text = StringTable.Csr();
            ImportButton.UseVisualStyleBackColor = false;
            ImportButton.Click += new EventHandler(ImportButtonClick);
            CancelButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            CancelButton.DialogResult = DialogResult.Cancel;
            CancelButton.FlatStyle = FlatStyle.System;
            CancelButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            CancelButton.Location = new Point(866, 0);
            CancelButton.Margin = new Padding(10, 0, 0, 0);
            CancelButton.Name = StringTable.bV();
            CancelButton.Size = new Size(96, 24);
            CancelButton.TabIndex = 7;
            CancelButton.Text = StringTable.CachedString792();
            editButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            editButton.Enabled = false;
            editButton.FlatStyle = FlatStyle.System;
            editButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            editButton.Location = new Point(700, 0);
            editButton.Margin = new Padding(0);
            editButton.Name = StringTable.CsS();
            editButton.Size = new Size(262, 24);
            editButton.TabIndex = 3;
            editButton.Text = StringTable.Css();
            editButton.Click += new EventHandler(EditButtonClick);
            FileDialog.DefaultExt = StringTable.nC();
            FileDialog.Filter = StringTable.nb();
            FileDialog.RestoreDirectory = true;
            FileDialog.Title = StringTable.CsT();
            browseButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            browseButton.BackColor = Color.Transparent;
            browseButton.FlatAppearance.BorderColor = Color.DarkGray;
            browseButton.FlatStyle = FlatStyle.Flat;
            browseButton.Location = new Point(937, 30);
            browseButton.Margin = new Padding(0);
            browseButton.Name = StringTable.BUJ();
            browseButton.Size = new Size(25, 21);
            browseButton.TabIndex = 2;
            browseButton.UseVisualStyleBackColor = false;
            browseButton.Click += new EventHandler(BrowseButtonClick);
            summaryLabel.AutoSize = true;
            summaryLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Bold, GraphicsUnit.Point, 204);
            summaryLabel.Location = new Point(0, 0);
            summaryLabel.Margin = new Padding(0);
            summaryLabel.MaximumSize = new Size(972, 0);
            summaryLabel.Name = StringTable.Cst();
            summaryLabel.Size = new Size(910, 26);
            summaryLabel.TabIndex = 221;
            summaryLabel.Text = StringTable.CsU();
            summaryLabel.Visible = false;
            reviewButton.Enabled = false;
            reviewButton.FlatStyle = FlatStyle.System;
            reviewButton.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            reviewButton.Location = new Point(223, 3);
            reviewButton.Margin = new Padding(0, 3, 10, 0);
            reviewButton.Name = StringTable.Csu();
            reviewButton.Size = new Size(91, 24);
            reviewButton.TabIndex = 4;
            reviewButton.Text = StringTable.CsV();
            reviewButton.Click += new EventHandler(ReviewButtonClick);
            statusLabel.AutoSize = true;
            statusLabel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            statusLabel.Location = new Point(0, 8);
            statusLabel.Margin = new Padding(0, 8, 3, 0);
            statusLabel.Name = StringTable.bT();
            statusLabel.Size = new Size(220, 13);
            statusLabel.TabIndex = 223;
            statusLabel.Text = StringTable.Csv();
            loadingPanel.BackColor = Color.White;
            loadingPanel.BorderStyle = BorderStyle.FixedSingle;
            loadingPanel.Controls.Add(loadingLabel);
            loadingPanel.Location = new Point(326, 192);
            loadingPanel.Name = StringTable.CsW();
            loadingPanel.Size = new Size(325, 104);
            loadingPanel.TabIndex = 224;
            loadingPanel.Visible = false;
            loadingLabel.AutoSize = true;
            loadingLabel.Location = new Point(66, 41);
            loadingLabel.Name = StringTable.Csw();
            loadingLabel.Size = new Size(196, 13);
            loadingLabel.TabIndex = 0;
            loadingLabel.Text = StringTable.CsX();
            statementTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            headerLayout.SetColumnSpan(statementTextBox, 2);
            statementTextBox.Location = new Point(102, 0);
            statementTextBox.Margin = new Padding(3, 0, 0, 10);
            statementTextBox.Name = StringTable.Csx();
            statementTextBox.ReadOnly = true;
            statementTextBox.Size = new Size(860, 21);
            statementTextBox.TabIndex = 225;
            mainLayout.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            mainLayout.AutoSize = true;
            mainLayout.ColumnCount = 1;
            mainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            mainLayout.Controls.Add(headerLayout, 0, 0);
            mainLayout.Controls.Add(summaryLayout, 0, 1);
            mainLayout.Controls.Add(toolbarLayout, 0, 2);
            mainLayout.Controls.Add(gridPanel, 0, 3);
            mainLayout.Controls.Add(footerLayout, 0, 4);
            mainLayout.Controls.Add(buttonsLayout, 0, 5);
            mainLayout.Location = new Point(10, 10);
            mainLayout.Name = StringTable.CSy();
            mainLayout.RowCount = 6;
            mainLayout.RowStyles.Add(new RowStyle());
            mainLayout.RowStyles.Add(new RowStyle());
            mainLayout.RowStyles.Add(new RowStyle());
            mainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            mainLayout.RowStyles.Add(new RowStyle());
            mainLayout.RowStyles.Add(new RowStyle());
            mainLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            mainLayout.Size = new Size(962, 682);
            mainLayout.TabIndex = 226;
            headerLayout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            headerLayout.AutoSize = true;
            headerLayout.ColumnCount = 3;
            headerLayout.ColumnStyles.Add(new ColumnStyle());
            headerLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            headerLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 25F));
            headerLayout.Controls.Add(fileLabel, 0, 1);
            headerLayout.Controls.Add(statementLabel, 0, 0);
            headerLayout.Controls.Add(filePathTextBox, 1, 1);
            headerLayout.Controls.Add(statementTextBox, 1, 0);
            headerLayout.Controls.Add(browseButton, 2, 1);
            headerLayout.Location = new Point(0, 0);
            headerLayout.Margin = new Padding(0, 0, 0, 3);
            headerLayout.Name = StringTable.CsY();
            headerLayout.RowCount = 2;
            headerLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            headerLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            headerLayout.Size = new Size(962, 60);
            headerLayout.TabIndex = 0;
            summaryLayout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            summaryLayout.AutoSize = true;
            summaryLayout.ColumnCount = 1;
            summaryLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            summaryLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            summaryLayout.Controls.Add(summaryLabel, 0, 0);
            summaryLayout.Location = new Point(0, 63);
            summaryLayout.Margin = new Padding(0, 0, 0, 3);
            summaryLayout.Name = StringTable.Csy();
            summaryLayout.RowCount = 1;
            summaryLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            summaryLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 26F));
            summaryLayout.Size = new Size(962, 26);
            summaryLayout.TabIndex = 2;
            toolbarLayout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            toolbarLayout.AutoSize = true;
            toolbarLayout.ColumnCount = 3;
            toolbarLayout.ColumnStyles.Add(new ColumnStyle());
            toolbarLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            toolbarLayout.ColumnStyles.Add(new ColumnStyle());
            toolbarLayout.Controls.Add(hintLabel, 0, 0);
            toolbarLayout.Controls.Add(editButton, 2, 0);
            toolbarLayout.Location = new Point(0, 92);
            toolbarLayout.Margin = new Padding(0, 0, 0, 3);
            toolbarLayout.Name = StringTable.CsZ();
            toolbarLayout.RowCount = 1;
            toolbarLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            toolbarLayout.Size = new Size(962, 24);
            toolbarLayout.TabIndex = 3;
            gridPanel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            gridPanel.Controls.Add(loadingPanel);
            gridPanel.Controls.Add(transactionsGrid);
            gridPanel.Location = new Point(0, 119);
            gridPanel.Margin = new Padding(0, 0, 0, 3);
            gridPanel.Name = StringTable.Csz();
            gridPanel.Size = new Size(962, 497);
            gridPanel.TabIndex = 4;
            footerLayout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            footerLayout.AutoSize = true;
            footerLayout.ColumnCount = 4;
            footerLayout.ColumnStyles.Add(new ColumnStyle());
            footerLayout.ColumnStyles.Add(new ColumnStyle());
            footerLayout.ColumnStyles.Add(new ColumnStyle());
            footerLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            footerLayout.Controls.Add(statusLabel, 0, 0);
            footerLayout.Controls.Add(reviewButton, 1, 0);
            footerLayout.Controls.Add(retryButton, 2, 0);
            footerLayout.Location = new Point(0, 619);
            footerLayout.Margin = new Padding(0, 0, 0, 10);
            footerLayout.Name = StringTable.CTA();
            footerLayout.RowCount = 1;
            footerLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            footerLayout.Size = new Size(962, 29);
            footerLayout.TabIndex = 5;
            retryButton.ForeColor = SystemColors.Highlight;
            retryButton.Location = new Point(327, 3);
            retryButton.Name = StringTable.CTa();
            retryButton.Size = new Size(286, 23);
            retryButton.TabIndex = 224;
            retryButton.Text = StringTable.CTB();
            retryButton.UseVisualStyleBackColor = true;
            retryButton.Visible = false;
            retryButton.Click += new EventHandler(RetryButtonClick);
            buttonsLayout.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            buttonsLayout.AutoSize = true;
            buttonsLayout.ColumnCount = 4;
            buttonsLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            buttonsLayout.ColumnStyles.Add(new ColumnStyle());
            buttonsLayout.ColumnStyles.Add(new ColumnStyle());
            buttonsLayout.ColumnStyles.Add(new ColumnStyle());
            buttonsLayout.Controls.Add(CancelButton, 3, 0);
            buttonsLayout.Controls.Add(ImportButton, 2, 0);
            buttonsLayout.Controls.Add(importAndContinueButton, 1, 0);
            buttonsLayout.Controls.Add(DontShowAgainCheckBox, 0, 0);
            buttonsLayout.Location = new Point(0, 658);
            buttonsLayout.Margin = new Padding(0);
            buttonsLayout.Name = StringTable.CTb();
            buttonsLayout.RowCount = 1;
            buttonsLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            buttonsLayout.Size = new Size(962, 24);
            buttonsLayout.TabIndex = 6;
            importAndContinueButton.Location = new Point(346, 0);
            importAndContinueButton.Margin = new Padding(10, 0, 0, 0);
            importAndContinueButton.Name = StringTable.CTC();
            importAndContinueButton.Size = new Size(329, 23);
            importAndContinueButton.TabIndex = 8;
            importAndContinueButton.Text = StringTable.CTc();
            importAndContinueButton.UseVisualStyleBackColor = true;
            importAndContinueButton.Visible = false;
            importAndContinueButton.Click += new EventHandler(ImportAndContinueClick);
            DontShowAgainCheckBox.AutoSize = true;
            DontShowAgainCheckBox.Location = new Point(3, 3);
            DontShowAgainCheckBox.Name = StringTable.CTD();
            DontShowAgainCheckBox.Size = new Size(219, 17);
            DontShowAgainCheckBox.TabIndex = 9;
            DontShowAgainCheckBox.Text = StringTable.CTd();
            DontShowAgainCheckBox.UseVisualStyleBackColor = true;
            DontShowAgainCheckBox.Visible = false;
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            ClientSize = new Size(984, 700);
            Controls.Add(mainLayout);
            Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
            MinimizeBox = false;
            MinimumSize = new Size(803, 600);
            Name = StringTable.CTE();
            ShowIcon = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.CTe();
            Load += new EventHandler(FormLoaded);
            Shown += new EventHandler(FormShown);
            ((ISupportInitialize)transactionsGrid).EndInit();
            loadingPanel.ResumeLayout(false);
            loadingPanel.PerformLayout();
            mainLayout.ResumeLayout(false);
            mainLayout.PerformLayout();
            headerLayout.ResumeLayout(false);
            headerLayout.PerformLayout();
            summaryLayout.ResumeLayout(false);
            summaryLayout.PerformLayout();
            toolbarLayout.ResumeLayout(false);
            toolbarLayout.PerformLayout();
            gridPanel.ResumeLayout(false);
            footerLayout.ResumeLayout(false);
            footerLayout.PerformLayout();
            buttonsLayout.ResumeLayout(false);
            buttonsLayout.PerformLayout();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
