/*
 * Drives a search dialog. Path dispatches form commands to searching, stopping, opening the list's
 * forms, fitting columns and closing, and sends anything it does not handle to the base
 * controller. The constructor builds a ReportBuilder polled by a WorkerGroup and subscribes
 * OnSessionEvent to the source built from that group, so searches start through the source and
 * results come back as events. Events are marshalled onto the dialog's thread: a table-and-rows
 * payload replaces the grid contents and rebuilds the columns, while later row batches are
 * appended. Row keys captured before an edit form opens let the newly added row be selected after
 * the rebuild.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using log4net;
using Microsoft.VisualBasic;
using AmaCore;
using App.Commit;
using App.Grid;
using App.Items;
using App.Quarters;
using App.Resources;
using App.Search;
using Dialogs2;

namespace App.Adapters
{
    [ComVisible(true)]
    public class SearchDialog2 : MainController
    {
        public class CommandNames
        {
            public const string SearchTextCommand = "SearchText";
            public const string RefreshCommand = "Refresh";
            public const string CreateCommand = "Create";
            public const string DeleteCommand = "Delete";
            public const string StopSearchCommand = "StopSearch";
        }

        private readonly ILog log;
        /// <summary>
        /// Snapshot of grid row keys taken by OpenSearchForm; while non-null it tells
        /// OnCmdSearchList to select the row that appeared, and SelectAddedRow sets it back to
        /// null.
        /// </summary>
        private List<string> _rowKeys;
        private ReportBuilder _reportBuilder;
        private ValueSpec _source;
        private WorkerGroup _workers;

        private SearchDialog Dialog => (SearchDialog)Parent;

        private SearchGrid View => (SearchGrid)Parent.Node;

        /// <summary>
        /// Представляет метод-обработчик, вызываемый при выполнении операции с командами формы.
        /// </summary>
        /// <param name="command"></param>
        public override void Path(string command)
        {
            // Commands that Exists rejects return here, before the cursor changes.
            if (!Exists(command)) return;

            Dialog.Cursor = Cursors.WaitCursor;

            // Any exception from a handler is shown to the user instead of propagating, and the
            // finally block restores the cursor either way.
            try
            {
                if (command == StringTable.cAj())
                {
                    // An empty search box sends an empty string rather than its text.
                    Search(Dialog.SearchBox.IsEmpty() ? string.Empty : Dialog.SearchBox.VirtualTextBox.Text);
                }
                else if (command == StringTable.djH())
                {
                    Search();
                }
                else if (command == StringTable.djh())
                {
                    StopSearch();
                }
                else if (command == StringTable.dji() || command == StringTable.BnN())
                {
                    OpenSearchForm();
                }
                else if (command == StringTable.dKA())
                {
                    OpenCurrentRow();
                }
                else if (command == StringTable.BnP())
                {
                    FitColumns();
                }
                else if (command == StringTable.BnL() || command == StringTable.Bnm())
                {
                    OnCancel();
                }
                else if (command != StringTable.Bnl() && command != StringTable.Bno())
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
                Dialog.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Очищает текущие результаты и запускает поиск по тексту.
        /// </summary>
        /// <param name="searchText"></param>
        private void Search(string searchText)
        {
            // Table is null after ResetResults, so clearing is skipped then; PendingRows is
            // cleared together with Table so both stay indexed from zero.
            if (!Information.IsNothing(View.Table))
            {
                View.Table.Clear();
                View.PendingRows.Clear();
            }
            ((ISearchable)_source).Search(searchText);
        }

        private void Search()
        {
            // Resets the table and schema, then re-enters Path with the text-search command, so
            // the search box text is used and the dispatcher's cursor and error handling apply.
            ResetResults();
            Path(StringTable.cAj());
        }

        private void ResetResults()
        {
            // The loading indicator is shown only when the options are not IsRequired;
            // OnCmdSearchList hides it under the same condition.
            if (!View.Options.IsRequired)
            {
                Dialog.ContentGrid.ShowLoading();
                Dialog.ContentGrid.Cursor = Cursors.WaitCursor;
            }
            // With Table null, later row batches in OnSessionEvent are dropped until a full table
            // payload arrives.
            View.Table = null;
            _reportBuilder.SetSchema(View.Definition);
        }

        private void StopSearch()
        {
            ((IChangeNotifier)_source).Subscribe(null);
            _workers.Dispose();
            _workers = null;
        }

        private void OpenSearchForm()
        {
            Form searchForm = View.Definition.CreateForm();
            // When CreateForm returns null, no keys are captured and no search runs.
            if (searchForm != null)
            {
                // Keys are captured before the form opens so SelectAddedRow can find the new row;
                // if the form is not confirmed, they stay set until the next grid rebuild uses
                // them.
                _rowKeys = GetRowKeys();
                if (searchForm.ShowDialog(Dialog) == DialogResult.OK)
                {
                    Search();
                }
            }
        }

        private void OpenCurrentRow()
        {
            View.Definition.ShowForm(Dialog, View.Row);
            // The search reruns however the form closed, reloading the grid.
            Search();
        }

        private void FitColumns()
        {
            GridView.FitColumnWidths(Dialog.ContentGrid.Grid, 11);
        }

        /// <summary>
        /// Представляет метод-обработчик, вызываемый при закрытии формы.
        /// </summary>
        private void OnCancel()
        {
            // Cached rows are emptied before closing, and the dialog result is set to OK rather
            // than Cancel.
            View.GetCachedRows().Clear();
            Dialog.DialogResult = DialogResult.OK;
            Dialog.Close();
        }

        /// <summary>
        /// Представляет метод, вызываемый при инициализации сетки данных с результатами поиска.
        /// </summary>
        private void OnCmdSearchList()
        {
            // The grid stays hidden while its layout and data are rebuilt and is shown again at
            // the end.
            Dialog.ContentGrid.Visible = false;
            View.Query = new GridLayout(StringTable.EPn(), string.Empty, string.Empty, true);
            // Columns are the list's standard columns followed by the definition's own columns
            // when a definition exists.
            List<ColumnDefinition> columns = ListSource.StandardColumns.ToList();
            if (!Information.IsNothing(View.Definition))
            {
                columns.AddRange(View.Definition.Columns.ToList());
            }
            GridColumnBuilder.ApplyColumnSpecs(View.Query, columns);
            Dialog.ContentGrid.BindData(View.Query, this, View.Table, false);
            if (!View.Options.IsRequired)
            {
                Dialog.ContentGrid.Cursor = Cursors.Arrow;
                Dialog.ContentGrid.HideLoading();
                // Column fitting goes through Path, so it gets the wait cursor and error display.
                Path(StringTable.BnP());
            }
            if (_rowKeys != null)
            {
                SelectAddedRow();
            }

            Dialog.ContentGrid.Visible = true;
        }

        public SearchDialog2(INodeContainer container) : base(container)
        {
            log = LogManager.GetLogger(StringTable.EPO());
            Init();
        }

        private void Init()
        {
            _reportBuilder = new ReportBuilder();
            // A single polling worker runs over the report builder; the labeled value built from
            // the group supplies the search source.
            _workers = new WorkerGroup(new PollingWorker[] { new PollingWorker(_reportBuilder) });
            InitSource(new LabeledValue(StringTable.EPo(), _workers).Value);
        }

        private void InitSource(ValueSpec source)
        {
            // The previous source is unsubscribed first, so only the new source delivers events to
            // OnSessionEvent.
            if (_source != null)
            {
                ((IChangeNotifier)_source).Subscribe(null);
            }
            _source = source;
            ((IChangeNotifier)_source).Subscribe(new Action<int, object>(OnSessionEvent));
        }

        /// <summary>
        /// Invoke needs a created window handle, so this pumps messages until the dialog has one,
        /// then does all grid work on the dialog's thread.
        /// </summary>
        private void OnSessionEvent(int eventKind, object payload)
        {
            try
            {
                while (!Dialog.IsHandleCreated)
                {
                    Application.DoEvents();
                }
                Dialog.Invoke(new MethodInvoker(delegate
                {
                    // A table-and-rows pair counts as a full result set whatever the event kind;
                    // other payloads are used only for the ready event kind.
                    bool isObjgDT = payload is KeyValuePair<DataTable, ArrayList>;

                    if (eventKind == _source.GetReadyEventKind() || isObjgDT)
                    {
                        Dialog.ContentGrid.Grid.SuspendLayout();
                        if (isObjgDT)
                        {
                            var keyValuePair = (KeyValuePair<DataTable, ArrayList>)payload;
                            // The grid holds its own copy of the table and its own list, though
                            // the listed row objects themselves are shared with the sender.
                            View.Table = keyValuePair.Key.Copy();
                            View.PendingRows = (ArrayList)keyValuePair.Value.Clone();
                            OnCmdSearchList();
                        }
                        else
                        {
                            // Row batches are dropped while Table is null, for example between
                            // ResetResults and the next full result.
                            if (!Information.IsNothing(View.Table))
                            {
                                var objgeCollection = payload as ICollection<KeyValuePair<DataRow, DataRow>>;
                                if (!Information.IsNothing(objgeCollection))
                                {
                                    foreach (var keyValuePair in objgeCollection)
                                    {
                                        // Each pair adds the key row's values to Table and the
                                        // value row to PendingRows at the same position, which
                                        // keeps index lookups in SearchGrid.GetDataRow aligned.
                                        View.Table.Rows.Add(keyValuePair.Key.ItemArray);
                                        View.PendingRows.Add(keyValuePair.Value);
                                    }
                                }
                            }
                        }
                        Dialog.ContentGrid.Grid.ResumeLayout();
                    }
                }));
            }
            catch (ObjectDisposedException ex)
            {
                // Errors from a disposed or not-yet-ready dialog are logged at debug level and
                // otherwise ignored.
                log.Debug(ex);
            }
            catch (InvalidOperationException ex)
            {
                log.Debug(ex);
            }
            catch (NullReferenceException ex)
            {
                log.Debug(ex);
            }
        }

        /// <summary>
        /// Example: keys before the form were [A, B] and now are [A, B, C], so the query is C and
        /// that row is selected; if nothing is new, the query is null and only a row whose key is
        /// an empty string matches.
        /// </summary>
        private void SelectAddedRow()
        {
            List<string> rowKeys = GetRowKeys();
            string query = rowKeys.Except(_rowKeys).FirstOrDefault();
            Xceed.Grid.DataRow row = Dialog.ContentGrid.Grid.DataRows.Cast<Xceed.Grid.DataRow>()
                .FirstOrDefault(dataRow => string.Equals(GetRowKey(dataRow), query ?? string.Empty));
            if (row != null)
            {
                SelectRow(row);
                Dialog.ContentGrid.Focus();
            }
            // Keys are dropped so later rebuilds do not try to reselect.
            _rowKeys = null;
        }

        private void SelectRow(Xceed.Grid.DataRow row)
        {
            Dialog.ContentGrid.SelectRow(row);
        }

        private List<string> GetRowKeys()
        {
            return Dialog.ContentGrid.Grid.DataRows.Cast<Xceed.Grid.DataRow>().Select(GetRowKey).ToList();
        }

        /// <summary>
        /// Concatenates the definition's column values with no separator; for example, cells "12"
        /// and "3" give the key "123".
        /// </summary>
        private string GetRowKey(Xceed.Grid.DataRow row)
        {
            StringBuilder key = new StringBuilder();
            foreach (ColumnDefinition column in View.Definition.Columns)
            {
                key.Append(row.Cells[column.FieldName].Value.ToString());
            }
            return key.ToString();
        }

        /// <summary>
        /// Selects the first grid row and sets the dialog result to OK.
        /// </summary>
        public void CompleteSearch()
        {
            Dialog.ContentGrid.SelectFirstRow();
            Dialog.DialogResult = DialogResult.OK;
        }
    }
}
