/*
 * Shows the messages of one arbitration case in a grid, with the case's header details above it.
 * The constructor stores only the case id; on Shown the form asks MessageRepository for the full
 * MessageContext, fills the header boxes and loads the messages on a worker thread, which hands
 * the list back to the UI thread for display. When the form was opened with initialLoad, the sync
 * button syncs, reloads the same way and reports a count; otherwise it only raises the refreshed
 * callbacks. Each grid row's hidden first cell links it back to its record in the messages list.
 */
using AmaCore;

using OBVEVO.Domain.Efrsb;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

namespace Persistence
{
    public partial class MessageListForm : Form
    {
        /// <summary>
        /// Records in the order the repository returned them. Each grid row's hidden column 0 holds
        /// a position in this list, so the list is replaced only together with a grid rebuild in
        /// DisplayMessages.
        /// </summary>
        private List<FedresursMessageRecord> messages;
        /// <summary>
        /// Multicast callbacks run by the sync button when initialLoad is false; changed only
        /// through AddRefreshed and RemoveRefreshed.
        /// </summary>
        private Action refreshed;
        private readonly string mainDirectory;
        private readonly IDbConnection dbConnection;
        private readonly MessageRepository repository;
        private MessageContext context;
        private readonly bool initialLoad;
        /// <summary>
        /// Written on the worker thread by SyncMessages and read on the UI thread only after that
        /// worker has completed.
        /// </summary>
        private int registeredCount;

        /// <summary>
        /// Adds a handler without a lock: it combines the handler with the value last seen, and
        /// CompareExchange stores the result only if refreshed still holds that value. Otherwise
        /// CompareExchange returns the newer value and the loop retries from it, so a concurrent
        /// add or remove is not lost.
        /// </summary>
        public void AddRefreshed(Action handler)
        {
            var current = refreshed;
            while (true)
            {
                var original = current;
                var combined = (Action)Delegate.Combine(original, handler);
                current = System.Threading.Interlocked.CompareExchange(
                    ref refreshed, combined, original);
                if (current == original) break;
            }
        }

        /// <summary>
        /// Uses the same compare-and-swap retry as AddRefreshed. Delegate.Remove drops the last
        /// occurrence of the handler, returns the list unchanged if the handler is absent, and
        /// yields null when the only handler is removed.
        /// </summary>
        public void RemoveRefreshed(Action handler)
        {
            var current = refreshed;
            while (true)
            {
                var original = current;
                var reduced = (Action)Delegate.Remove(original, handler);
                current = System.Threading.Interlocked.CompareExchange(
                    ref refreshed, reduced, original);
                if (current == original) break;
            }
        }

        public MessageListForm(IDbConnection dbConnection,
            Guid arbitrationCaseId, string mainDirectory, bool initialLoad)
        {
            this.mainDirectory = mainDirectory;
            this.dbConnection = dbConnection;
            repository = new MessageRepository(dbConnection);
            // Only the case id is known here; the other fields come from FindContext when the form
            // is shown.
            context = new MessageContext();
            context.SetCaseId(arbitrationCaseId);
            this.initialLoad = initialLoad;

            InitializeComponent();
        }

        private void ShowSelectedMessage()
        {
            var selectedRows =
                messageDataGridView.SelectedRows;
            // With MultiSelect off, at most one row is selected; nothing happens when none is.
            if (selectedRows != null && selectedRows.Count > 0)
            {
                // Cell 0 holds the record's position in messages as a string, written before
                // sorting, so the mapping survives any row order: a row holding "3" opens
                // messages[3] even if it is displayed first.
                var index = Convert.ToInt32(selectedRows[0]
                    .Cells[(0)].Value);
                var record = messages[index];
                var window = new MessageViewerForm();
                window.ShowMessage(record);
                window.ShowDialog(this);
            }
        }

        private void syncButton_Click(object sender, EventArgs e)
        {
            if (initialLoad)
            {
                Cursor = Cursors.WaitCursor;
                var sync = new Action(this.SyncMessages);
                // BeginInvoke runs SyncMessages on a thread-pool thread. The loop pumps window
                // messages with DoEvents until it finishes, so the form keeps repainting
                // meanwhile.
                IAsyncResult asyncResult = sync.BeginInvoke(null, null);
                while (!asyncResult.IsCompleted)
                {
                    Application.DoEvents();
                }
                try
                {
                    // EndInvoke rethrows any exception raised inside SyncMessages, so a failed
                    // sync is reported here and the reload below is skipped.
                    sync.EndInvoke(asyncResult);
                }
                catch (Exception ex)
                {
                    Cursor = Cursors.Arrow;
                    MessageDisplay.LogAndShowError(this, ex.Message, ex);
                    return;
                }
                // LoadMessages catches its own exceptions, so this second call is not ended with
                // EndInvoke.
                asyncResult = new Action(this.LoadMessages).BeginInvoke(null, null);
                while (!asyncResult.IsCompleted)
                {
                    Application.DoEvents();
                }
                Cursor = Cursors.Arrow;
                // registeredCount was taken before the sync ran, so it shows the count as it stood
                // before syncing.
                labelStatus.Text = string.Format($"{DateTime.Now.ToLocalTime()}, зарегистрирован в сервисе: {registeredCount}");
                return;
            }
            // Without initialLoad the form does no syncing itself and leaves the reload to the
            // handlers registered through AddRefreshed; with no handlers nothing happens.
            refreshed?.Invoke();
        }

        private void SyncMessages()
        {
            // ManagerId holds the first column of FindContext's row, result_method_section_id,
            // which is the value CountMessages filters on.
            registeredCount = repository.CountMessages(context.ManagerId());

            var bankruptService = new FedresursMessageSync(dbConnection);
            bankruptService.SyncDebtor(context.ManagerId(), context.DebtorId(), mainDirectory);
        }

        private void openButton_Click(object sender, EventArgs e)
        {
            ShowSelectedMessage();
        }

        private void MessageListForm_Load(object sender, EventArgs e)
        {
            labelStatus.Text = $"Загрузка...";
            // Hides the labels whose public boxes a caller left empty. FillContext later sets the
            // visibility of all five label-and-box pairs again from the loaded context.
            if (string.IsNullOrEmpty(CaseNumberBox.Text))
            {
                caseNumberLabel.Visible = false;
            }
            if (string.IsNullOrEmpty(CourtNameBox.Text))
            {
                courtNameLabel.Visible = false;
            }
            if (string.IsNullOrEmpty(ProcedureTypeBox.Text))
            {
                procedureTypeLabel.Visible = false;
            }
            if (string.IsNullOrEmpty(DebtorNameBox.Text))
            {
                debtorNameLabel.Visible = false;
            }
        }

        private void messageDataGridView_SortCompare(object sender,
            DataGridViewSortCompareEventArgs e)
        {
            if (e.Column.Index == 1)
            {
                var publishDate1 =
                    DateTime.Parse(e.CellValue1.ToString());
                var publishDate2 =
                    DateTime.Parse(e.CellValue2.ToString());
                e.SortResult = publishDate1.CompareTo(publishDate2);
                e.Handled = true;
            }
        }

        private void messageDataGridView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            ShowSelectedMessage();
        }

        private void MessageListForm_Shown(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            try
            {
                context = repository.FindContext(context.CaseId()) ?? context;
            }
            catch (Exception ex)
            {
                MessageDisplay.LogAndShowError(this, ex.Message, ex);
                Close();
            }
            // FindContext returns null when the case has no row; the constructor context is then
            // kept.
            FillContext(context);

            // LoadMessages fills the grid through Invoke, which blocks the worker until
            // DisplayMessages returns, so this loop ends only after the rows are on screen.
            IAsyncResult asyncResult = new Action(this.LoadMessages).BeginInvoke(null, null);
            while (!asyncResult.IsCompleted)
            {
                Application.DoEvents();
            }

            Cursor = Cursors.Arrow;
        }

        private void LoadMessages()
        {
            try
            {
                // Passes the same ManagerId key that SyncMessages counts with; the repository
                // matches it against the view's debtor_id column.
                var messages = repository.FindMessages(context.ManagerId());
                // Controls may only be touched on the UI thread, so the list is marshalled there
                // with Invoke; this also makes the worker wait until the grid is filled.
                Invoke(new Action<List<FedresursMessageRecord>>(DisplayMessages), messages);
            }
            catch (Exception ex)
            {
                MessageDisplay.LogAndShowError(this, ex.Message, ex);
            }
        }

        private void DisplayMessages(List<FedresursMessageRecord> messageRecords)
        {
            labelStatus.Text = "Загрузка...";
            // Stored before the rows are built, so the index lookups in ShowSelectedMessage refer
            // to this list.
            messages = messageRecords;
            messageDataGridView.Rows.Clear();
            var index = 0;
            foreach (var message in messageRecords)
            {
                var rowIndex = messageDataGridView.Rows.Add();
                var cells =
                    messageDataGridView.Rows[rowIndex].Cells;
                // Index numbers follow list order: three records get "0", "1" and "2" whatever
                // their dates.
                cells[(0)].Value = (index ++).ToString();
                // The date is stored as a value rather than as text, so the format string below
                // applies to it and the sort compares dates.
                cells[(1)].Value = message.PublishDate;
                cells[(2)].Value =
                    Interop.Mimelio.efrsb.MessageInfo.ResolveMessageType(message.MessageType);
                cells[(3)].Value = message.MessageNumber;
            }
            messageDataGridView.Columns[(1)].DefaultCellStyle.Format =
                "dd.MM.yyyy HH:mm";
            // Sorts newest first: a record with a later publish date rises above an earlier one,
            // and each row's hidden cell still holds its original list position.
            messageDataGridView.Sort(
                messageDataGridView.Columns[(1)],
                ListSortDirection.Descending);
        }

        /// <summary>
        /// Sets each box's text, then shows the label and box only when the value is neither null
        /// nor empty. A context with no court name therefore shows no court row at all.
        /// </summary>
        private void FillContext(MessageContext debtorInfo)
        {
            CaseNumberBox.Text = debtorInfo.CaseNumber();
            caseNumberLabel.Visible = !string.IsNullOrEmpty(debtorInfo.CaseNumber());
            CaseNumberBox.Visible = !string.IsNullOrEmpty(debtorInfo.CaseNumber());

            CourtNameBox.Text = debtorInfo.CourtName();
            courtNameLabel.Visible = !string.IsNullOrEmpty(debtorInfo.CourtName());
            CourtNameBox.Visible = !string.IsNullOrEmpty(debtorInfo.CourtName());

            ProcedureTypeBox.Text = debtorInfo.ProcedureType();
            procedureTypeLabel.Visible = !string.IsNullOrEmpty(debtorInfo.ProcedureType());
            ProcedureTypeBox.Visible = !string.IsNullOrEmpty(debtorInfo.ProcedureType());

            ManagerNameBox.Text = debtorInfo.ManagerName();
            managerNameLabel.Visible = !string.IsNullOrEmpty(debtorInfo.ManagerName());
            ManagerNameBox.Visible = !string.IsNullOrEmpty(debtorInfo.ManagerName());

            DebtorNameBox.Text = debtorInfo.DebtorName();
            debtorNameLabel.Visible = !string.IsNullOrEmpty(debtorInfo.DebtorName());
            DebtorNameBox.Visible = !string.IsNullOrEmpty(debtorInfo.DebtorName());
        }
    }
}
