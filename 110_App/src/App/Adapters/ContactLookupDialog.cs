/*
 * Drives a search-and-pick dialog: command strings from the form are routed through Path to
 * handlers that search, create, edit, collect and accept contact rows, working on a SearchForm
 * (the parent) and a GridRowSelector (the parent's node). A search goes out through the query
 * built in CreateWorkers, and its results come back to OnQueryResults, which moves them onto the
 * form's thread for ApplyResults. A snapshot payload rebuilds the table and grid, while later row
 * batches for the current query id are appended. Model.Table and Model.RowCache are kept
 * index-aligned, and IsNewRow relies on that to drop duplicates. Before a create or collect, the
 * visible row keys are captured so that ShowResults can select the row that appeared afterwards. A
 * separate ContactSyncManager lookup can be started and stopped, and it reports its state through
 * indicator colours on the form.
 */
#region

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using AmaCore;
using App.Commit;
using App.Grid;
using App.Items;
using App.Processing;
using App.Quarters;
using App.Resources;
using App.Search;
using CreditorRegistry;
using DataSync;
using Dialogs2;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Analytics.Serialization;

#endregion


namespace App.Adapters
{
    /// <summary>
    /// Exposed to COM; inherits command routing from MainController and overrides Path below to add
    /// this dialog's commands.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ContactLookupDialog : MainController
        {
            #region General fields

            // General fields
            private ContactSyncManager results;

            /// <summary>
            /// Logger named by StringTable.LoggerName(); used only to record exceptions swallowed
            /// in the result and help-label callbacks.
            /// </summary>
            private readonly log4net.ILog log;
            /// <summary>
            /// Target of the report worker; PrepareSearch resets its schema to the current list
            /// source before each search.
            /// </summary>
            private ReportBuilder reportBuilder;
            /// <summary>
            /// Target of the export worker; PrepareSearch re-initializes it with Results and the
            /// current list source, and its ready flag follows Model.IsSuppressed.
            /// </summary>
            private ContactExporter contactExporter;

            /// <summary>
            /// Source of search results: as IChangeNotifier it delivers results to OnQueryResults,
            /// as ISearchRunner it starts searches, and its Id tells current results and worker
            /// events apart from stale ones.
            /// </summary>
            private ValueSpec query;
            /// <summary>
            /// Owns the two polling workers; DetachQuery disposes it and sets it to null.
            /// </summary>
            private WorkerGroup workers;
            /// <summary>
            /// Row keys (see CaptureRowKeys) taken before a create or collect; when non-null,
            /// ShowResults selects the first row whose key is new, and SelectNewRow then sets it
            /// back to null.
            /// </summary>
            private List<string> previousRowKeys;
            /// <summary>
            /// Becomes true once the report worker finishes with Completed status; in this class
            /// only the constructor sets it to false.
            /// </summary>
            private bool isBusy;
            /// <summary>
            /// Becomes true once the export worker finishes with Completed status; in this class
            /// only the constructor sets it to false.
            /// </summary>
            private bool isPending;


            /// <summary>
            /// The dialog form is the controller's Parent; the cast throws InvalidCastException if
            /// the parent is any other type.
            /// </summary>
            private SearchForm View
            {
                get { return (SearchForm) Parent; }
            }

            /// <summary>
            /// Selection state lives in the parent's Node and is cast to GridRowSelector on every
            /// access.
            /// </summary>
            public GridRowSelector Model
            {
                get { return (GridRowSelector) Parent.Node; }
            }

            /// <summary>
            /// Current background lookup; it is null until StartLookup or AssignResults sets it,
            /// and StopLookup disposes it but keeps the reference.
            /// </summary>
            public ContactSyncManager Results
            {
                get { return results; }
            }

            public void AssignResults(ContactSyncManager value)
            {
                results = value;
            }

            #endregion

            /// <summary>
            /// Workers and the query subscription are set up here, so the query exists and is
            /// subscribed before any command reaches Path.
            /// </summary>
            public ContactLookupDialog(INodeContainer container) : base(container)
            {
                log = log4net.LogManager.GetLogger(StringTable.LoggerName());

                IsBusy = false;
                IsPending = false;

                CreateWorkers();
            }

            /// <summary>
            /// Builds each worker around its task, groups them, and installs the query produced
            /// from the group through SetQuery; the finished handlers later compare each worker's
            /// Id with that query's Id.
            /// </summary>
            private void CreateWorkers()
            {
                reportBuilder = new ReportBuilder();
                PollingWorker reportWorker = new PollingWorker(reportBuilder);
                contactExporter = new ContactExporter();
                PollingWorker exportWorker = new PollingWorker(contactExporter);
                workers = new WorkerGroup(new PollingWorker[] {reportWorker, exportWorker});
                SetQuery(new LabeledValue(StringTable.QueryName(), workers).Value);
                reportWorker.AddFinished(new EventHandler(OnReportWorkerFinished));
                exportWorker.AddFinished(new EventHandler(OnExportWorkerFinished));
            }


            /// <summary>
            /// Commands unknown to Exists are ignored. Each known command shows a wait cursor, runs
            /// its handler and restores the default cursor even on error; exceptions are shown to
            /// the user instead of being rethrown. A command that matches no handler and neither of
            /// the two ignored names falls through to the base controller. Handlers call Path
            /// themselves (RefreshResults re-enters with the search command), so nested calls pass
            /// through the same checks.
            /// </summary>
            public override void Path(string command)
            {
                if (!Exists(command)) return;

                View.Cursor = Cursors.WaitCursor;

                try
                {
                    if (string.Equals(command, StringTable.SearchCommand()))
                    {
                        // While the search box shows its hint, the hint is not search text, so an
                        // empty string is searched instead.
                        Search(View.SearchBoxItem.IsHintShown() ? string.Empty : View.SearchBoxItem.VirtualTextBox.Text);
                    }
                    else if (string.Equals(command, StringTable.RefreshCommand()))
                    {
                        RefreshResults();
                    }
                    else if (string.Equals(command, StringTable.DetachCommand()))
                    {
                        DetachQuery();
                    }
                    else if (string.Equals(command, StringTable.CreateCommand()) ||
                             string.Equals(command, StringTable.CreateAltCommand()))
                    {
                        CreateItem();
                    }
                    else if (string.Equals(command, StringTable.CollectSelectionCommand()))
                    {
                        CollectSelection();
                    }
                    else if (string.Equals(command, StringTable.EditCommand()))
                    {
                        EditItem();
                    }
                    else if (string.Equals(command, StringTable.ActivateGridCommand()))
                    {
                        ActivateGrid();
                    }
                    else if (string.Equals(command, StringTable.AcceptCommand()) ||
                             string.Equals(command, StringTable.AcceptAltCommand()))
                    {
                        AcceptSelection();
                    }
                    else if (string.Equals(command, StringTable.StartLookupCommand()))
                    {
                        StartLookup();
                    }
                    else if (string.Equals(command, StringTable.StopLookupCommand()))
                    {
                        StopLookup();
                    }
                    else if (!string.Equals(command, StringTable.IgnoredCommand()) &&
                             !string.Equals(command, StringTable.IgnoredAltCommand()))
                    {
                        base.Path(command);
                    }
                }
                catch (Exception ex)
                {
                    MessageDisplay.ShowExceptionMessage(ex, null);
                }
                finally
                {
                    View.Cursor = Cursors.Default;
                }
            }


            /// <summary>
            /// Suspends the lookup and unhooks its three handlers before disposing it, so the
            /// form's indicators stop changing; it does nothing if no lookup was started.
            /// </summary>
            private void StopLookup()
            {
                if (Results == null) return;

                Results.IsSuspended = true;
                Results.RemoveCompleted(new EventHandler(OnLookupCompleted));
                Results.RemoveUpdated(new EventHandler(OnLookupUpdated));
                Results.RemoveProgress(new ProgressChangedEventHandler(OnLookupProgress));
                Results.Dispose();
            }


            /// <summary>
            /// Replaces Results with a fresh manager and hooks its completed, updated and progress
            /// events to the indicator handlers before Start is called.
            /// </summary>
            private void StartLookup()
            {
                AssignResults(new ContactSyncManager());
                Results.AddCompleted(new EventHandler(OnLookupCompleted));
                Results.AddUpdated(new EventHandler(OnLookupUpdated));
                Results.AddProgress(new ProgressChangedEventHandler(OnLookupProgress));
                Results.Start();
            }


            private void ActivateGrid()
            {
                View.resultGrid.ActivateGrid();
            }


            /// <summary>
            /// Resets the table and workers for the current list source, then runs the search
            /// command with the current search box text; the snapshot from that search rebuilds the
            /// grid.
            /// </summary>
            private void RefreshResults()
            {
                PrepareSearch();
                Path(StringTable.SearchCommand());
            }


            /// <summary>
            /// A current row whose identifier column sits at a position above 0 and holds a
            /// non-empty value is first resolved via CollectSelection; if OverrideRow is still null
            /// afterwards, the dialog stays open. Otherwise the form closes with OK.
            /// </summary>
            private void AcceptSelection()
            {
                Model.SelectedRows.Clear();

                if (!Information.IsNothing(Model.Row) &&
                    Model.Row.Table.Columns.IndexOf(ContactSyncManager.ColumnKeys.ValueColumn) > 0 &&
                    !string.IsNullOrEmpty(Conversions.ToString(Model.Row[ContactSyncManager.ColumnKeys.ValueColumn])))
                {
                    Path(StringTable.CollectSelectionCommand());
                    if (Information.IsNothing(Model.OverrideRow))
                    {
                        return;
                    }
                }

                View.DialogResult = DialogResult.OK;
                View.Close();
            }


            /// <summary>
            /// With no current row, or a current row lacking an identifier, the list source's
            /// creation form is shown modally; on OK the grid is refreshed, and the dialog is also
            /// closed with OK when Source2 is in Deleted mode. A row that has an identifier is
            /// instead passed to FindRow as a ContactLite, and a non-null result triggers a
            /// refresh.
            /// </summary>
            private void CreateItem()
            {
                if (Information.IsNothing(Model.Row) || Model.Row.Table.Columns.IndexOf(ContactSyncManager.ColumnKeys.ValueColumn) < 0 || Model.Row.IsNull(ContactSyncManager.ColumnKeys.ValueColumn))
                {
                    Form form = Model.CurrentItem.CreateForm();
                    if (form != null)
                    {
                        // Keys are captured before the form can add a row, so the refresh can pick
                        // out the new one.
                        previousRowKeys = CaptureRowKeys();
                        DialogResult dialogResult = form.ShowDialog(View);
                        if (dialogResult == DialogResult.OK)
                        {
                            // The dialog is closed here, yet RefreshResults below still runs.
                            if (Model.Source2.Mode == RecordState.Deleted)
                            {
                                View.DialogResult = DialogResult.OK;
                                View.Close();
                            }

                            RefreshResults();
                            return;
                        }
                    }
                }
                else if (Model.CurrentItem.FindRow(ToContact(Model.Row), true, !Model.Source2.IsBackground) != null)
                {
                    previousRowKeys = CaptureRowKeys();
                    RefreshResults();
                }
            }


            /// <summary>
            /// Fills Model.SelectedRows and sets OverrideRow. When Model.Filtered(false) is empty,
            /// only the current row is resolved via FindRow. Otherwise each returned row is
            /// resolved if it carries an identifier, or added as it is. FindRow's second argument
            /// is true only when PrimaryView is Deleted, and its third is true unless Source2 runs
            /// in the background.
            /// </summary>
            private void CollectSelection()
            {
                previousRowKeys = CaptureRowKeys();

                if (Model.Filtered(false).Count <= 0)
                {
                    Model.OverrideRow = Model.CurrentItem.FindRow(ToContact(Model.Row), Model.PrimaryView == RecordState.Deleted, !Model.Source2.IsBackground);
                    Model.SelectedRows.Add(Model.OverrideRow);
                    return;
                }

                foreach (DataRow row in Model.Filtered(false))
                {
                    // A row carrying an identifier is resolved through the current list source.
                    if (row.Table.Columns.IndexOf(ContactSyncManager.ColumnKeys.ValueColumn) > 0 &&
                        !string.IsNullOrEmpty(Conversions.ToString(row[ContactSyncManager.ColumnKeys.ValueColumn])))
                    {
                        Model.SelectedRows.Add(Model.CurrentItem.FindRow(ToContact(row), Model.PrimaryView == RecordState.Deleted, !Model.Source2.IsBackground));
                    }
                    else
                    {
                        Model.SelectedRows.Add(row);
                    }
                }

                // Only reached with a non-empty filtered set, so SelectedRows has at least one
                // entry; that entry is null when FindRow found nothing.
                Model.OverrideRow = (DataRow) Model.SelectedRows[0];
            }


            /// <summary>
            /// Only a current row whose identifier column is null opens the list source's edit
            /// form; for other rows the command does nothing. The current row must exist and have
            /// that column, or IsNull throws.
            /// </summary>
            private void EditItem()
            {
                if (Model.Row.IsNull(ContactSyncManager.ColumnKeys.ValueColumn))
                {
                    Model.CurrentItem.ShowForm(View, Model.Row);
                    RefreshResults();
                }
            }


            /// <summary>
            /// Runs before every search. Unless the source is in background mode, grid input is
            /// locked and a wait cursor shown, and ShowResults undoes both. Setting Model.Table to
            /// null makes ApplyResults drop incremental batches until the next snapshot creates a
            /// table, and lets Search skip its clear.
            /// </summary>
            private void PrepareSearch()
            {
                if (!Model.Source2.IsBackground)
                {
                    View.resultGrid.DisableInput();
                    View.resultGrid.Cursor = Cursors.WaitCursor;
                }

                Model.Table = null;
                reportBuilder.SetSchema(Model.CurrentItem);
                contactExporter.Initialize(Results, Model.CurrentItem);
            }


            /// <summary>
            /// Rebuilds the grid: a new layout, columns made of the standard columns followed by
            /// the current list source's columns, then binding to Model.Table. The grid is hidden
            /// for the rebuild and shown again at the end. When row keys were captured earlier, the
            /// newly added row is selected.
            /// </summary>
            private void ShowResults()
            {
                View.resultGrid.Visible = false;

                Model.State = new GridLayout(StringTable.LayoutName(), string.Empty, string.Empty, true);

                List<ColumnDefinition> list = ListSource.StandardColumns.ToList();

                if (!Information.IsNothing(Model.CurrentItem))
                {
                    list.AddRange(Model.CurrentItem.Columns.ToList());
                }

                GridColumnBuilder.ApplyColumnSpecs(Model.State, list);

                View.resultGrid.Bind(Model.State, this, Model.Table, false);

                if (!Model.Source2.IsBackground)
                {
                    View.resultGrid.Cursor = Cursors.Arrow;
                    View.resultGrid.EnableInput();
                    Path(StringTable.ActivateGridCommand());
                }

                if (previousRowKeys != null)
                {
                    SelectNewRow();
                }

                View.resultGrid.Visible = true;
            }


            /// <summary>
            /// Stops result delivery by clearing the query's subscriber, then disposes the worker
            /// group; the query reference itself is kept.
            /// </summary>
            private void DetachQuery()
            {
                if (query != null)
                {
                    ((IChangeNotifier) query).Subscribe(null);
                }

                workers?.Dispose();
                workers = null;
            }


            /// <summary>
            /// Starts a search for text; results do not return here but arrive later through
            /// OnQueryResults. Existing rows and cached source rows are emptied together so they
            /// stay aligned; after PrepareSearch the table is null and this clear is skipped.
            /// </summary>
            public void Search(string text)
            {
                if (!Information.IsNothing(Model.Table))
                {
                    Model.Table.Clear();
                    Model.RowCache.Clear();
                }

                // The exporter's ready flag is taken from IsSuppressed again before each search.
                contactExporter.SetReady(Model.IsSuppressed);
                ((ISearchRunner) query).Search(text);
            }

            /// <summary>
            /// Clears the grid filter and sets OK; in WinForms, setting DialogResult on a form
            /// shown with ShowDialog ends its modal loop.
            /// </summary>
            public void AcceptDialog()
            {
                View.resultGrid.ResetFilter();
                View.DialogResult = DialogResult.OK;
            }

            /// <summary>
            /// Switches the list source used for columns, FindRow and forms, applies the analytics
            /// check box as the read-only state, then searches again with the new source.
            /// </summary>
            public void SetSearchResult(ListSource source)
            {
                Model.CurrentItem = source;
                SetReadOnly(View.ComputeAnalyticsChecked());
                RefreshResults();
            }

            /// <summary>
            /// Sets Model.IsSuppressed and the exporter's ready flag together, so the two cannot
            /// diverge.
            /// </summary>
            public void SetReadOnly(bool value)
            {
                Model.IsSuppressed = value;
                contactExporter.SetReady(Model.IsSuppressed);
            }


            /// <summary>
            /// Builds a ContactLite from a result row, one field per column via
            /// Conversions.ToString; the row must contain every listed column, since the DataRow
            /// indexer throws ArgumentException for a missing one.
            /// </summary>
            public static ContactLite ToContact(DataRow row)
            {
                return new ContactLite
                {
                    id = Conversions.ToString(row[ContactSyncManager.ColumnKeys.ValueColumn]),
                    address = Conversions.ToString(row[ContactSyncManager.ColumnKeys.NameColumnAlt]),
                    addressf = Conversions.ToString(row[ContactSyncManager.ColumnKeys.EmailColumn]),
                    date_reg = Conversions.ToString(row[ContactSyncManager.ColumnKeys.EmailColumnAlt]),
                    fio = Conversions.ToString(row[ContactSyncManager.ColumnKeys.NameColumn]),
                    inn = Conversions.ToString(row[ContactSyncManager.ColumnKeys.LabelColumn]),
                    ogrn = Conversions.ToString(row[ContactSyncManager.ColumnKeys.StatusColumnAlt]),
                    okpo = Conversions.ToString(row[ContactSyncManager.ColumnKeys.LabelColumnAlt]),
                    region = Conversions.ToString(row[ContactSyncManager.ColumnKeys.PhoneColumn]),
                    stitle = Conversions.ToString(row[ContactSyncManager.ColumnKeys.DateColumn]),
                    title = Conversions.ToString(row[ContactSyncManager.ColumnKeys.DateColumnAlt])
                };
            }


            /// <summary>
            /// Returns one key per grid data row. Each key joins the string value of every cell for
            /// the current list source's columns, in column order and with no separator; for
            /// example, cells "12" and "A" give "12A". SelectNewRow compares two captures of these
            /// keys to find rows that appeared in between.
            /// </summary>
            private List<string> CaptureRowKeys()
            {
                return View.resultGrid.Grid.DataRows.Cast<Xceed.Grid.DataRow>().Select(gridRow =>
                {
                    StringBuilder builder = new StringBuilder();
                    for (int last = Model.CurrentItem.Columns.Count() - 1, index = 0; index <= last; index++)
                    {
                        builder.Append(gridRow.Cells[Model.CurrentItem.Columns[index].FieldName].Value
                            .ToString());
                    }

                    return builder.ToString();
                }).ToList();
            }


            /// <summary>
            /// Takes the first key present now but absent from previousRowKeys, finds the grid row
            /// with the same key by ordinal comparison, then selects and focuses it. For example,
            /// previous keys [1A, 2B] and current [1A, 2B, 3C] select the row keyed 3C. With no new
            /// key the target is null and is compared as an empty string. previousRowKeys is
            /// cleared in every case, so the selection happens once.
            /// </summary>
            private void SelectNewRow()
            {
                string targetKey = CaptureRowKeys().Except(previousRowKeys).FirstOrDefault();

                Xceed.Grid.DataRow line = View.resultGrid.Grid.DataRows.Cast<Xceed.Grid.DataRow>()
                    .FirstOrDefault(gridRow =>
                    {
                        StringBuilder builder = new StringBuilder();
                        for (int last = Model.CurrentItem.Columns.Count() - 1,
                                index = 0;
                            index <= last;
                            index++)
                        {
                            builder.Append(gridRow.Cells[Model.CurrentItem.Columns[index].FieldName].Value
                                .ToString());
                        }

                        return string.CompareOrdinal(builder.ToString(), targetKey ?? string.Empty) == 0;
                    });

                if (line != null)
                {
                    GoToRow(line);
                    View.resultGrid.Focus();
                }

                previousRowKeys = null;
            }


            /// <summary>
            /// Clears the old query's subscriber first so it no longer calls OnQueryResults, then
            /// subscribes the new query.
            /// </summary>
            private void SetQuery(ValueSpec value)
            {
                if (query != null)
                {
                    ((IChangeNotifier) query).Subscribe(null);
                }

                query = value;
                ((IChangeNotifier) query).Subscribe(new Action<int, object>(OnQueryResults));
            }

            /// <summary>
            /// Result callback from the query. It pumps the message loop until the form's window
            /// handle exists, because Invoke needs one, and it drops results that arrive while the
            /// form is still loading. The work then runs on the form's thread through a synchronous
            /// Invoke. Disposed, invalid-operation and null-reference exceptions, such as those
            /// raised while the form is closing, are logged at debug level instead of propagating.
            /// </summary>
            private void OnQueryResults(int searchToken, object payload)
            {
                try
                {
                    while (!View.IsHandleCreated)
                    {
                        Application.DoEvents();
                    }

                    if (View.IsLoading)
                    {
                        return;
                    }

                    View.Invoke(new MethodInvoker(() => ApplyResults(searchToken, payload)));
                }
                catch (ObjectDisposedException disposedException)
                {
                    log.Debug(disposedException);
                }
                catch (InvalidOperationException operationException)
                {
                    log.Debug(operationException);
                }
                catch (NullReferenceException nullException)
                {
                    log.Debug(nullException);
                }
            }


            /// <summary>
            /// A KeyValuePair&lt;DataTable, ArrayList&gt; payload is a snapshot and is applied
            /// whatever its token; any other payload is a batch, ignored unless its token equals
            /// query.Id. A snapshot replaces Model.Table with a copy and RowCache with a shallow
            /// clone. When the search box holds real text rather than the hint, both are emptied,
            /// so only the columns remain and later batches supply the rows.
            /// </summary>
            private void ApplyResults(int searchToken, object payload)
            {
                bool isSnapshot = payload is KeyValuePair<DataTable, ArrayList>;
                if (searchToken != query.Id && !isSnapshot)
                {
                    return;
                }

                // Layout stays suspended for the whole update, and every exit path below resumes
                // it.
                View.resultGrid.Grid.SuspendLayout();

                if (isSnapshot)
                {
                    KeyValuePair<DataTable, ArrayList> snapshot = (KeyValuePair<DataTable, ArrayList>) payload;
                    Model.Table = snapshot.Key.Copy();
                    Model.RowCache = (ArrayList) snapshot.Value.Clone();
                    if (!string.IsNullOrEmpty(View.SearchBoxItem.VirtualTextBox.Text) && !View.SearchBoxItem.IsHintShown())
                    {
                        Model.Table.Clear();
                        Model.RowCache.Clear();
                    }

                    ShowResults();
                }
                else
                {
                    // No table exists before the first snapshot or after PrepareSearch, so the
                    // batch is dropped.
                    if (Information.IsNothing(Model.Table))
                    {
                        View.resultGrid.Grid.ResumeLayout();
                        return;
                    }

                    // In a batch of pairs, Key supplies the display values and Value the source
                    // row kept in RowCache, at the same index; pairs are added without a duplicate
                    // check.
                    ICollection<KeyValuePair<DataRow, DataRow>> pairs = payload as ICollection<KeyValuePair<DataRow, DataRow>>;
                    if (!Information.IsNothing(pairs))
                    {
                        foreach (KeyValuePair<DataRow, DataRow> pair in pairs)
                        {
                            Model.Table.Rows.Add(pair.Key.ItemArray);
                            Model.RowCache.Add(pair.Value);
                        }
                    }
                    else
                    {
                        // Otherwise the payload is a list of source rows, and each row is added to
                        // both Table and RowCache only if IsNewRow finds no duplicate.
                        foreach (DataRow row in (IList<DataRow>) payload)
                        {
                            if (IsNewRow(row))
                            {
                                Model.Table.Rows.Add(row.ItemArray);
                                Model.RowCache.Add(row);
                            }
                        }
                    }
                }

                View.resultGrid.Grid.ResumeLayout();
                View.RefreshPreview();
            }


            /// <summary>
            /// Returns false when the candidate's LabelColumn value is non-empty and equals, by
            /// binary comparison, the identifying field of a cached source row: Inn for bank
            /// contact and debtor-table rows, Column30 for manager rows, Notes for debtors-dataset
            /// rows. For example, a cached ContactRow with Inn 7701 rejects a candidate labelled
            /// 7701. A candidate with an empty label is always accepted. The loop is bounded by
            /// Table.Rows.Count but reads RowCache, so it relies on the two being aligned.
            /// </summary>
            private bool IsNewRow(DataRow candidate)
            {
                bool isValid = true;
                for (int last = Model.Table.Rows.Count - 1, index = 0; index <= last; index++)
                {
                    DataRow line = (DataRow) Model.RowCache[index];

                    // Cached rows of any other type are never compared and cannot cause a
                    // rejection.
                    if (line is BankContactCollection.ContactRow &&
                        Operators.ConditionalCompareObjectEqual(
                            ((BankContactCollection.ContactRow) line).Inn, candidate[ContactSyncManager.ColumnKeys.LabelColumn], false) &&
                        !string.IsNullOrEmpty(Conversions.ToString(candidate[ContactSyncManager.ColumnKeys.LabelColumn])))
                    {
                        isValid = false;
                        break;
                    }

                    if (line is DebtorTable.DebtorRow &&
                        Operators.ConditionalCompareObjectEqual(
                            ((DebtorTable.DebtorRow) line).Inn, candidate[ContactSyncManager.ColumnKeys.LabelColumn], false) &&
                        !string.IsNullOrEmpty(Conversions.ToString(candidate[ContactSyncManager.ColumnKeys.LabelColumn])))
                    {
                        isValid = false;
                        break;
                    }

                    if (line is ManagerDataSet.ManagerRow &&
                        Operators.ConditionalCompareObjectEqual(
                            ((ManagerDataSet.ManagerRow) line).Column30, candidate[ContactSyncManager.ColumnKeys.LabelColumn], false) &&
                        !string.IsNullOrEmpty(Conversions.ToString(candidate[ContactSyncManager.ColumnKeys.LabelColumn])))
                    {
                        isValid = false;
                        break;
                    }

                    if (line is DebtorsDataSet.DebtorsRow &&
                        Operators.ConditionalCompareObjectEqual(
                            ((DebtorsDataSet.DebtorsRow) line).Notes, candidate[ContactSyncManager.ColumnKeys.LabelColumn], false) &&
                        !string.IsNullOrEmpty(Conversions.ToString(candidate[ContactSyncManager.ColumnKeys.LabelColumn])))
                    {
                        isValid = false;
                        break;
                    }
                }

                return isValid;
            }

            public bool IsBusy
            {
                get { return isBusy; }
                set { isBusy = value; }
            }

            /// <summary>
            /// The help label is refreshed only when this worker's Id matches the current query's
            /// Id and the source is not in background mode; a Completed status sets IsBusy
            /// whichever query the worker belonged to.
            /// </summary>
            private void OnReportWorkerFinished(object sender, EventArgs e)
            {
                PollingWorker emitter = (PollingWorker) sender;

                if (emitter.Id == query.Id &&
                    !Model.Source2.IsBackground)
                {
                    UpdateHelpLabel();
                }

                if (emitter.Status == WorkerState.Completed)
                {
                    IsBusy = true;
                }
            }

            public bool IsPending
            {
                get { return isPending; }
                set { isPending = value; }
            }

            /// <summary>
            /// Works like the report handler, except that a Completed status sets IsPending.
            /// </summary>
            private void OnExportWorkerFinished(object sender, EventArgs e)
            {
                PollingWorker emitter = (PollingWorker) sender;

                if (emitter.Id == query.Id &&
                    !Model.Source2.IsBackground)
                {
                    UpdateHelpLabel();
                }

                if (emitter.Status == WorkerState.Completed)
                {
                    IsPending = true;
                }
            }

            /// <summary>
            /// Shows the help label when the search box has any text, or PrimaryView is Deleted,
            /// and the grid has no data rows; otherwise hides it. A form that is already disposed
            /// is only logged.
            /// </summary>
            private void UpdateHelpLabel()
            {
                try
                {
                    if ((!string.IsNullOrEmpty(View.SearchBoxItem.VirtualTextBox.Text) ||
                         Model.PrimaryView == RecordState.Deleted) &&
                        View.resultGrid.Grid.DataRows.Count == 0)
                    {
                        View.ShowHelpLabel();
                    }
                    else
                    {
                        View.HideHelpLabel();
                    }
                }
                catch (ObjectDisposedException disposedException)
                {
                    log.Debug(disposedException);
                }
            }


            private void GoToRow(Xceed.Grid.DataRow row)
            {
                View.resultGrid.SelectRow(row);
            }

            /// <summary>
            /// Lookup event handlers: an update shows the yellow indicator, progress the green one,
            /// and completion the plain one.
            /// </summary>
            private void OnLookupUpdated(object sender, EventArgs e) { View.ShowIndicatorYellow(); }

            private void OnLookupCompleted(object sender, EventArgs e) { View.ShowIndicator(); }

            private void OnLookupProgress(object sender, EventArgs e) { View.ShowIndicatorGreen(); }

            /// <summary>
            /// Public command-name constants, each equal to its own member name.
            /// </summary>
            public class CommandNames
            {
                public const string SearchText = "SearchText";
                public const string Refresh = "Refresh";
                public const string Create = "Create";
                public const string CreateOfAnalytics = "CreateOfAnalytics";
                public const string Delete = "Delete";
                public const string StopSearch = "StopSearch";
                public const string StartWorkLookupAPI = "StartWorkLookupAPI";
                public const string StopWorkLookupAPI = "StopWorkLookupAPI";
            }
        }
}
