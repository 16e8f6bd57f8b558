/*
 * A Windows Forms control that shows one page of records from an item set in a grid, lets the user
 * mark rows passed or failed, and shows a detail view for the single selected row. Load stores the
 * document, source and page size, then fills a DataTable on a worker thread while the UI thread
 * keeps pumping messages. It wraps each table row in a ReportRow through the overridable
 * CreateItem, binds those rows to the grid, and sets the row-number range and page label. Reload
 * repeats this without the page limit. The code indexes table.Rows, rows and grid.DataRows with
 * the same index throughout.
 */
using System.Linq;

namespace App.Import2 {
    public class PagedGridPanel : System.Windows.Forms.UserControl {
        private System.ComponentModel.Container components;
        private System.Windows.Forms.Button checkButton;
        private System.Windows.Forms.Button acceptButton;
        private System.Windows.Forms.Button rejectButton;
        private Xceed.Grid.GridControl grid;
        private Xceed.Grid.GroupByRow groupByRow;
        private Xceed.Grid.ColumnManagerRow columnManagerRow;
        private Xceed.Grid.DataRow dataRowTemplate;
        private System.Windows.Forms.Label rangeLabel;
        private System.Windows.Forms.NumericUpDown rowNumberUpDown;
        private System.Windows.Forms.Button resetButton;
        private System.Windows.Forms.Button loadAllButton;
        private System.Data.DataTable table;
        private System.Collections.ArrayList rows;
        /// <summary>
        /// Positions in pageState.Groups of groups that have at least one element, filled by
        /// BuildRows; entry i belongs to the rule column whose name is built from the rule-column
        /// format and i.
        /// </summary>
        private int[] ruleColumns;
        protected global::PersonalPropertyReports.IItemSet dataSource;
        protected Document2 pageState;

        private int pageSize;

        private System.Windows.Forms.Label pageSuffixLabel;
        private System.Windows.Forms.Label pageNumberLabel;
        private System.Windows.Forms.Label pageCaptionLabel;
        private System.Windows.Forms.Panel headerPanel;
        private System.Windows.Forms.Panel gridPanel;
        private System.Windows.Forms.Panel buttonPanel;
        private System.Windows.Forms.Panel detailPanel;
        public System.Windows.Forms.Panel contentPanel;

        /// <summary>
        /// Set by FillTable and cleared by the worker's finally block; the UI thread polls it, and
        /// the check and load-all handlers return at once while it is set.
        /// </summary>
        private bool loading;

        /// <summary>
        /// The worker entry point takes no arguments, so FillTable passes the source, target table,
        /// start and limit flag through these fields.
        /// </summary>
        private global::PersonalPropertyReports.IItemSet loadSource;

        private System.Data.DataTable loadTable;

        private int loadStart;

        private bool loadLimited;

        /// <summary>
        /// Exception caught on the worker thread; FillTable rethrows it on the UI thread once the
        /// worker has finished.
        /// </summary>
        private System.Exception loadError;

        /// <summary>
        /// ShowDetail shifts currentRow into previousRow so the old row's status can go to the
        /// detail view before the view is swapped.
        /// </summary>
        private ReportRow previousRow;

        private ReportRow currentRow;

        /// <summary>
        /// View looked up for the current row's value type; it can be null when no lookup exists or
        /// none matches.
        /// </summary>
        private InputControl detailView;

        /// <summary>
        /// Static, so one clock is shared by all instances; its Now is passed to dataSource.Format
        /// when row numbers are built.
        /// </summary>
        public static global::App.Persistence.IClock Formatter = new global::App.Views3.SystemTimeSource();

        /// <summary>
        /// Null whenever contentPanel's parent does not implement IEditorSession, which is why
        /// every use checks for null first.
        /// </summary>
        protected IEditorSession Host {
            get { return contentPanel.Parent as IEditorSession; }
        }

        private string statusColumnName = App.Resources.StringTable.StatusColumn();

        /// <summary>
        /// Starts from a named resource color and is replaced by the grid's back color in
        /// ConfigureColumns; UpdateStatusCell passes it to ResolveColor.
        /// </summary>
        private System.Drawing.Color statusBackColor = System.Drawing.Color.FromName(App.Resources.StringTable.DefaultColorName());

        /// <summary>
        /// InitializeComponent must run first because CreateGrid uses the template row, header rows
        /// and gridPanel it creates.
        /// </summary>
        public PagedGridPanel() {
            InitializeComponent();
            CreateGrid();
            LayoutDetailView();
        }
        
        /// <summary>
        /// Lookup used when the host chain offers none; the base returns null, so the base class
        /// never finds a detail view.
        /// </summary>
        protected virtual IComponentLookup FallbackHost {
            get { return null; }
        }
        
        /// <summary>
        /// Controls whether the name column is shown; ConfigureColumns reads it.
        /// </summary>
        protected virtual bool IsPrimaryColumnVisible {
            get { return true; }
        }
        
        /// <summary>
        /// Controls whether the number column is shown; ConfigureColumns reads it.
        /// </summary>
        protected virtual bool IsSecondaryColumnVisible {
            get { return true; }
        }

        
        /// <summary>
        /// Prefers the host editor's lookup and uses FallbackHost only when any link of that chain
        /// is null. Returns null if neither lookup exists. viewType may itself be null and is
        /// passed on to Find unchanged.
        /// </summary>
        protected InputControl GetDetailView(System.Type viewType) {
            IComponentLookup lookup = null;
            if (Host == null || Host.Editor == null || Host.Editor.Lookup == null) {
                lookup = FallbackHost;
            } else {
                lookup = Host.Editor.Lookup;
            }

            if (lookup != null) {
                return lookup.Find(viewType);
            }

            return null;
        }

        /// <summary>
        /// Builds the grid once, with the shared template row and two fixed header rows, and hooks
        /// selection changes. The grid fills gridPanel with 20 px of padding on the left and right.
        /// </summary>
        protected void CreateGrid() {
            grid = new Xceed.Grid.GridControl();
            grid.AllowCellNavigation = true;
            ((System.Windows.Forms.Control)(grid)).Dock = System.Windows.Forms.DockStyle.Fill;
            grid.DataRowTemplate = dataRowTemplate;
            grid.FixedHeaderRows.Add(((Xceed.Grid.Row)(groupByRow)));
            grid.FixedHeaderRows.Add(((Xceed.Grid.Row)(columnManagerRow)));
            grid.HideSelection = false;
            grid.InactiveSelectionBackColor = System.Drawing.SystemColors.InactiveCaption;
            ((System.Windows.Forms.Control)(grid)).Name = App.Resources.StringTable.GridName();
            ((System.Windows.Forms.Control)(grid)).TabIndex = 7;
            grid.SelectedRowsChanged += new System.EventHandler(OnSelectedRowsChanged);
            gridPanel.Controls.Add(((System.Windows.Forms.Control)(grid)));
            gridPanel.Padding = new System.Windows.Forms.Padding(20, 0, 20, 0);
        }

        /// <summary>
        /// Docks the current detailView into detailPanel and sizes the panel to it. The finally
        /// block runs even on the early return when the view is null. It removes the first control
        /// that is not the current view, so the previous view is swapped out, or simply removed
        /// when there is no new one.
        /// </summary>
        protected void LayoutDetailView() {
            try {
                if (detailView == null) { return; }

                detailView.Dock = System.Windows.Forms.DockStyle.Fill;
                detailView.AutoScroll = false;
                detailView.Name = App.Resources.StringTable.DetailViewName();
                detailView.TabIndex = 9;

                detailPanel.Size = detailView.Size;
                detailPanel.Controls.Add(detailView);
            } finally {
                System.Windows.Forms.Control staleView = detailPanel.Controls.Cast<System.Windows.Forms.Control>().FirstOrDefault(IsNotDetailView);
                if (staleView != null) {
                    detailPanel.Controls.Remove(staleView);
                }

                detailPanel.ResumeLayout(true);
            }
        }

        /// <summary>
        /// Disposes the designer container only when called from Dispose rather than from a
        /// finalizer.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-style layout. The row-number spinner starts at 1, with a wide maximum that Load
        /// and Reload narrow later. A change to the page number text triggers repositioning of the
        /// suffix label.
        /// </summary>
        private void InitializeComponent() {
            pageSuffixLabel = new System.Windows.Forms.Label();
            pageNumberLabel = new System.Windows.Forms.Label();
            pageCaptionLabel = new System.Windows.Forms.Label();
            loadAllButton = new System.Windows.Forms.Button();
            resetButton = new System.Windows.Forms.Button();
            checkButton = new System.Windows.Forms.Button();
            rowNumberUpDown = new System.Windows.Forms.NumericUpDown();
            rangeLabel = new System.Windows.Forms.Label();
            rejectButton = new System.Windows.Forms.Button();
            acceptButton = new System.Windows.Forms.Button();
            dataRowTemplate = new Xceed.Grid.DataRow();
            groupByRow = new Xceed.Grid.GroupByRow();
            columnManagerRow = new Xceed.Grid.ColumnManagerRow();
            headerPanel = new System.Windows.Forms.Panel();
            gridPanel = new System.Windows.Forms.Panel();
            buttonPanel = new System.Windows.Forms.Panel();
            detailPanel = new System.Windows.Forms.Panel();
            contentPanel = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(rowNumberUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(dataRowTemplate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(columnManagerRow)).BeginInit();
            headerPanel.SuspendLayout();
            buttonPanel.SuspendLayout();
            contentPanel.SuspendLayout();
            SuspendLayout();
            pageSuffixLabel.Location = new System.Drawing.Point(151, 10);
            pageSuffixLabel.Name = App.Resources.StringTable.PageSuffixLabelName();
            pageSuffixLabel.Size = new System.Drawing.Size(100, 16);
            pageSuffixLabel.TabIndex = 19;
            pageSuffixLabel.Text = App.Resources.StringTable.PageSuffixText();
            pageNumberLabel.Font = new System.Drawing.Font(App.Resources.StringTable.DefaultFontName(), 9.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)204);
            pageNumberLabel.Location = new System.Drawing.Point(139, 8);
            pageNumberLabel.Name = App.Resources.StringTable.PageNumberLabelName();
            pageNumberLabel.Size = new System.Drawing.Size(84, 16);
            pageNumberLabel.TabIndex = 18;
            pageNumberLabel.Text = App.Resources.StringTable.PageNumberText();
            pageNumberLabel.TextChanged += new System.EventHandler(OnPageNumberTextChanged);
            pageCaptionLabel.Location = new System.Drawing.Point(3, 10);
            pageCaptionLabel.Name = App.Resources.StringTable.PageCaptionLabelName();
            pageCaptionLabel.Size = new System.Drawing.Size(141, 16);
            pageCaptionLabel.TabIndex = 17;
            pageCaptionLabel.Text = App.Resources.StringTable.PageCaptionText();
            loadAllButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            loadAllButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            loadAllButton.Location = new System.Drawing.Point(264, 37);
            loadAllButton.Name = App.Resources.StringTable.LoadAllButtonName();
            loadAllButton.Size = new System.Drawing.Size(207, 24);
            loadAllButton.TabIndex = 10;
            loadAllButton.Text = App.Resources.StringTable.LoadAllButtonText();
            loadAllButton.Click += new System.EventHandler(OnLoadAllClick);
            resetButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            resetButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resetButton.Location = new System.Drawing.Point(14, 37);
            resetButton.Name = App.Resources.StringTable.ResetButtonName();
            resetButton.Size = new System.Drawing.Size(117, 24);
            resetButton.TabIndex = 5;
            resetButton.Text = App.Resources.StringTable.ResetButtonText();
            resetButton.Click += new System.EventHandler(OnResetClick);
            checkButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            checkButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            checkButton.Location = new System.Drawing.Point(139, 37);
            checkButton.Name = App.Resources.StringTable.CheckButtonName();
            checkButton.Size = new System.Drawing.Size(117, 24);
            checkButton.TabIndex = 2;
            checkButton.Text = App.Resources.StringTable.CheckButtonText();
            checkButton.Click += new System.EventHandler(OnCheckClick);
            rowNumberUpDown.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            rowNumberUpDown.Location = new System.Drawing.Point(494, 11);
            rowNumberUpDown.Maximum = new decimal(new int[] {
            1000000000,
            0,
            0,
            0});
            rowNumberUpDown.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            rowNumberUpDown.Name = App.Resources.StringTable.RowNumberName();
            rowNumberUpDown.Size = new System.Drawing.Size(48, 20);
            rowNumberUpDown.TabIndex = 3;
            rowNumberUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            rowNumberUpDown.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            rowNumberUpDown.ValueChanged += new System.EventHandler(OnRowNumberChanged);
            rangeLabel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
            rangeLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            rangeLabel.Location = new System.Drawing.Point(150, 8);
            rangeLabel.Name = App.Resources.StringTable.RangeLabelName();
            rangeLabel.Size = new System.Drawing.Size(344, 23);
            rangeLabel.TabIndex = 4;
            rangeLabel.Text = App.Resources.StringTable.RangeLabelText();
            rangeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            rejectButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            rejectButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            rejectButton.Location = new System.Drawing.Point(640, 11);
            rejectButton.Name = App.Resources.StringTable.RejectButtonName();
            rejectButton.Size = new System.Drawing.Size(85, 24);
            rejectButton.TabIndex = 1;
            rejectButton.Text = App.Resources.StringTable.RejectText();
            rejectButton.Click += new System.EventHandler(OnRejectClick);
            acceptButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            acceptButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            acceptButton.Location = new System.Drawing.Point(548, 11);
            acceptButton.Name = App.Resources.StringTable.AcceptButtonName();
            acceptButton.Size = new System.Drawing.Size(85, 24);
            acceptButton.TabIndex = 0;
            acceptButton.Text = App.Resources.StringTable.AcceptButtonText();
            acceptButton.Click += new System.EventHandler(OnAcceptClick);
            ((Xceed.Grid.Row)(dataRowTemplate)).AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            groupByRow.AllowSort = false;
            ((Xceed.Grid.GridElement)(groupByRow)).Visible = false;
            columnManagerRow.AllowSort = false;
            headerPanel.Controls.Add(pageSuffixLabel);
            headerPanel.Controls.Add(pageCaptionLabel);
            headerPanel.Controls.Add(pageNumberLabel);
            headerPanel.Dock = System.Windows.Forms.DockStyle.Top;
            headerPanel.Location = new System.Drawing.Point(0, 0);
            headerPanel.Name = App.Resources.StringTable.HeaderPanelName();
            headerPanel.Size = new System.Drawing.Size(738, 38);
            headerPanel.TabIndex = 1;
            gridPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            gridPanel.Location = new System.Drawing.Point(0, 38);
            gridPanel.Name = App.Resources.StringTable.GridPanelName();
            gridPanel.Size = new System.Drawing.Size(738, 0);
            gridPanel.TabIndex = 2;
            buttonPanel.Controls.Add(loadAllButton);
            buttonPanel.Controls.Add(resetButton);
            buttonPanel.Controls.Add(acceptButton);
            buttonPanel.Controls.Add(checkButton);
            buttonPanel.Controls.Add(rejectButton);
            buttonPanel.Controls.Add(rowNumberUpDown);
            buttonPanel.Controls.Add(rangeLabel);
            buttonPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            buttonPanel.Location = new System.Drawing.Point(0, 67);
            buttonPanel.Name = App.Resources.StringTable.ButtonPanelName();
            buttonPanel.Size = new System.Drawing.Size(738, 73);
            buttonPanel.TabIndex = 3;
            detailPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            detailPanel.Location = new System.Drawing.Point(0, -73);
            detailPanel.Name = App.Resources.StringTable.DetailPanelName();
            detailPanel.Size = new System.Drawing.Size(738, 140);
            detailPanel.TabIndex = 4;
            contentPanel.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | (System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            contentPanel.Controls.Add(gridPanel);
            contentPanel.Controls.Add(detailPanel);
            contentPanel.Controls.Add(buttonPanel);
            contentPanel.Controls.Add(headerPanel);
            contentPanel.Location = new System.Drawing.Point(0, 289);
            contentPanel.Name = App.Resources.StringTable.ContentPanelName();
            contentPanel.Size = new System.Drawing.Size(738, 140);
            contentPanel.TabIndex = 4;
            Controls.Add(contentPanel);
            Name = App.Resources.StringTable.PagedGridPanelName();
            Size = new System.Drawing.Size(738, 502);
            ((System.ComponentModel.ISupportInitialize)(rowNumberUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(dataRowTemplate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(columnManagerRow)).EndInit();
            headerPanel.ResumeLayout(false);
            buttonPanel.ResumeLayout(false);
            contentPanel.ResumeLayout(false);
            ResumeLayout(false);
        }
        
        /// <summary>
        /// After Clear, reattaches the template and the two fixed header rows in the same order
        /// CreateGrid uses, so each rebinding starts from the same grid shape.
        /// </summary>
        private void ResetGrid() {
            grid.Clear();
            grid.DataRowTemplate = dataRowTemplate;
            grid.FixedHeaderRows.Add(((Xceed.Grid.Row)(groupByRow)));
            grid.FixedHeaderRows.Add(((Xceed.Grid.Row)(columnManagerRow)));
        }
        
        /// <summary>
        /// Order matters here. The table must exist before BuildRows reads it, and ConfigureColumns
        /// looks columns up by name, so it runs only after the rows are bound. Status cells need
        /// grid.DataRows, so they are painted after EndInit. Errors are printed and shown in a
        /// message box and are not rethrown, which can leave the control partly loaded.
        /// </summary>
        public void Load(Document2 document, global::PersonalPropertyReports.IItemSet source, int size) {
            try {
                dataSource = source;
                pageState = document;
                pageSize = size;

                OnBeforeLoad();
                LoadTable(pageState.Deferred);
                BuildRows(pageState.Deferred);

                grid.BeginInit();
                ResetGrid();
                grid.DataSource = rows;
                ConfigureColumns(grid.Columns);
                // Hooks Ctrl+C copying on each cell of the data row template.
                foreach (object cell in ((Xceed.Grid.CellRow)(grid.DataRowTemplate)).Cells) {
                    ((Xceed.Grid.VisualGridElement)((Xceed.Grid.Cell)(cell))).KeyDown += new System.Windows.Forms.KeyEventHandler(OnCellKeyDown);
                }
                grid.EndInit();
                UpdateStatusCells();

                // Converts the page into displayed record numbers. For example, with Deferred 40,
                // Offset 0 and 20 rows, the range is 41 to 60.
                rowNumberUpDown.Minimum = (decimal)(pageState.Deferred + pageState.Offset + 1);
                rowNumberUpDown.Maximum = (decimal)((pageState.Deferred + pageState.Offset) + rows.Count);
                rowNumberUpDown.Value = rowNumberUpDown.Minimum;

                // One-based page number. For example, with Deferred 40 and pageSize 20, Ceiling(41
                // / 20.0) is 3; with Deferred 0 it is 1.
                pageNumberLabel.Text = ((int)(System.Math.Ceiling(((double)(pageState.Deferred + 1)) / pageSize))).ToString();

                int total = dataSource.Count();
                rangeLabel.Text = string.Format(App.Resources.StringTable.RangeFormat(), ((object)(rowNumberUpDown.Minimum)), ((object)(rowNumberUpDown.Maximum)), total);
                // Selects the first row so the detail view and spinner start on it.
                SelectRow(0);
            } catch (System.Exception ex) {
                System.Console.WriteLine(ex.ToString());
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Replaces the table and fills at most one page, beginning at start.
        /// </summary>
        private void LoadTable(int start) {
            table = new System.Data.DataTable();
            FillTableLimited(dataSource, table, start);
        }
        
        /// <summary>
        /// Fills every remaining item from start, with no page limit.
        /// </summary>
        public void FillTable(global::PersonalPropertyReports.IItemSet source, System.Data.DataTable target, int start) {
            FillTable(source, target, start, false);
        }
        
        public void FillTableLimited(global::PersonalPropertyReports.IItemSet source, System.Data.DataTable target, int start) {
            FillTable(source, target, start, true);
        }

        /// <summary>
        /// Runs LoadRowsWorker on a new thread. Meanwhile, every 10 ms it calls DoEvents so the
        /// window stays responsive, and it shows the host's wait cursor when a host exists. The
        /// loop ends only when the worker clears loading, which its finally block always does.
        /// </summary>
        private void FillTable(global::PersonalPropertyReports.IItemSet source, System.Data.DataTable target, int start, bool limited) {
            if (Host != null) { Host.Cursor(); }
            loading = true;
            loadLimited = limited;
            loadSource = source;
            loadTable = target;
            loadStart = start;
            loadError = null;
            System.Threading.Thread worker = new System.Threading.Thread(LoadRowsWorker);
            worker.Start();
            while (loading) {
                System.Threading.Thread.Sleep(10);
                System.Windows.Forms.Application.DoEvents();
            }
            // Releases the source and table references once the worker is done; the table itself
            // stays with the caller.
            loadSource = null;
            loadTable = null;
            if (Host != null) { Host.RestoreCursor(); }
            System.Exception error = loadError;
            loadError = null;
            if (error != null) {
                // The worker's failure reaches the caller wrapped, with the same message and the
                // original as the inner exception.
                throw new System.InvalidOperationException(error.Message, error);
            }
        }
        
        /// <summary>
        /// Items() with no argument yields column names, which become table columns in order.
        /// Items(start) yields records from loadStart plus pageState.Offset, and each cell takes
        /// LabelFor at its column index. It runs off the UI thread but writes only to loadTable,
        /// which is not yet bound to the grid.
        /// </summary>
        public void LoadRowsWorker() {
            try {
                int columnCount = 0;
                foreach (string column in loadSource.Items()) {
                    loadTable.Columns.Add(column);
                    columnCount++;
                }
                foreach (global::PersonalPropertyReports.ILabelProvider item in loadSource.Items(loadStart + pageState.Offset)) {
                    System.Data.DataRow row = loadTable.NewRow();
                    for (int index = 0; index < columnCount; index++) {
                        row[index] = item.LabelFor(index);
                    }
                    loadTable.Rows.Add(row);
                // In limited mode, it stops as soon as the table holds pageSize rows; for example,
                // with pageSize 20 it returns right after adding the 20th row.
                if (loadLimited && loadTable.Rows.Count >= pageSize) {
                        return;
                    }
                }
                return;
            } catch (System.Exception ex) {
                loadError = ex;
            } finally {
                // Runs on success, on the early return and on failure alike, so the polling loop
                // in FillTable always ends.
                loading = false;
            }
        }
        
        /// <summary>
        /// Finds the status, number, name and rule columns by name and sets their titles and
        /// widths. It then clears the list and re-adds only those columns in that fixed order, so
        /// any other bound columns are dropped.
        /// </summary>
        private void ConfigureColumns(Xceed.Grid.Collections.ColumnList columns) {
            Xceed.Grid.Column statusColumn = columns[columns.IndexOf(statusColumnName)];
            statusColumn.Title = App.Resources.StringTable.StatusColumnTitle();
            statusColumn.Width = 60;
            // Captured here so status cells reset to the grid's own background.
            statusBackColor = grid.BackColor;
            
            
            Xceed.Grid.Column numberColumn = columns[columns.IndexOf(App.Resources.StringTable.NumberColumn())];
            numberColumn.Title = App.Resources.StringTable.NumberColumnTitle();
            numberColumn.Width = 50;
            numberColumn.Visible = IsSecondaryColumnVisible;
            Xceed.Grid.Column nameColumn = columns[columns.IndexOf(App.Resources.StringTable.NameColumn())];
            nameColumn.Title = App.Resources.StringTable.NameColumnTitle();
            nameColumn.Width = 200;
            nameColumn.Visible = IsPrimaryColumnVisible;
            System.Collections.ArrayList ruleColumnList = new System.Collections.ArrayList();
            // Rule column i takes its title from the group at ruleColumns[i]. For example, groups
            // with element counts 2, 0 and 1 give ruleColumns [0, 2], so rule columns 0 and 1 are
            // titled after groups 0 and 2.
            for (int index = 0; index < ruleColumns.Length; index++) {
                Xceed.Grid.Column column = columns[columns.IndexOf(string.Format(App.Resources.StringTable.RuleColumnFormat(), index))];
                Rule rule = ((Rule)(pageState.Groups[ruleColumns[index]]));
                column.Title = rule.Name;
                ruleColumnList.Add(column);
            }
            columns.Clear();
            columns.Add(statusColumn);
            columns.Add(numberColumn);
            columns.Add(nameColumn);
            foreach (Xceed.Grid.Column column in ruleColumnList) {
                columns.Add(column);
            }
        }
        
        public System.Collections.IEnumerable Items {
            get { return new ResultRowEnumerable(rows); }
        }

        /// <summary>
        /// Counts rows whose state is Passed.
        /// </summary>
        public int IncludedCount {
            get {
                int count = 0;
                foreach (object row in rows) {
                    if (((ReportRow)(row)).State == ReportRow.ResultState.Passed) {
                        count++;
                    }
                }
                return count;
            }
        }
        
        /// <summary>
        /// Counts every row whose state is not Neutral, which includes failed rows as well as
        /// passed ones.
        /// </summary>
        public int ModifiedCount {
            get {
                int count = 0;
                foreach (object row in rows) {
                    if (((ReportRow)(row)).State != ReportRow.ResultState.Neutral) {
                        count++;
                    }
                }
                return count;
            }
        }
        
        /// <summary>
        /// Ignored while a fill is in progress.
        /// </summary>
        private void OnCheckClick(object sender, System.EventArgs e) {
            if (loading) {
                return;
            }
            ApplyFilter();
            UpdateStatusCells();
            grid.Refresh();
        }

        /// <summary>
        /// Table row i sets the state of rows[i]. The detail view and spinner are disabled during
        /// the pass and re-enabled afterwards. It returns the number of rows that passed.
        /// </summary>
        public int ApplyFilter() {
            int included = 0;
            int index = 0;
            DetailEnabled = false;
            foreach (System.Data.DataRow row in table.Rows) {
                bool passed = IsRowFiltered(row);

                SetState(index, passed ? ReportRow.ResultState.Passed : ReportRow.ResultState.Failed);
                
                if (passed) {
                    included++;
                }
                index++;
            }
            DetailEnabled = true;
            return included;
        }
        
        /// <summary>
        /// Group i is checked against table column i, so the table's first columns must follow the
        /// group order. A group whose IsOptional is true and whose cell is empty fails the row at
        /// once. Otherwise the row passes only if at least one group that has elements has a
        /// non-empty cell. For example, with groups A (one element) and B (none), the row "", "x"
        /// fails and the row "y", "" passes. With no groups at all, the row fails.
        /// </summary>
        protected virtual bool IsRowFiltered(System.Data.DataRow row) {
            int index = 0;
            bool allEmpty = true;
            foreach (Rule rule in pageState.Groups) {
                bool empty = IsCellEmpty(row, index);
                if (rule.IsOptional && empty) {
                    return false;
                }
                if (rule.Elements.Count > 0) {
                    if (!empty) {
                        allEmpty = false;
                    }
                }
                index++;
            }
            
            return !allEmpty;
        }
        
        /// <summary>
        /// A cell counts as empty when it is DBNull or its trimmed text equals the EmptyText
        /// resource.
        /// </summary>
        protected bool IsCellEmpty(System.Data.DataRow row, int index) {
            object value = row[index];
            return ((value == System.DBNull.Value) || (value.ToString().Trim() == App.Resources.StringTable.EmptyText()));
        }
        
        /// <summary>
        /// Sets every row back to Neutral and repaints; the table is not touched.
        /// </summary>
        private void OnResetClick(object sender, System.EventArgs e) {
            foreach (object row in rows) {
                ((ReportRow)(row)).State = ReportRow.ResultState.Neutral;
            }
            UpdateStatusCells();
            grid.Refresh();
        }
        
        /// <summary>
        /// Out-of-range indexes are ignored, so moving past the last row does nothing. An already
        /// selected row is left alone, which stops the loop when OnSelectedRowsChanged sets the
        /// spinner value and that change calls back here.
        /// </summary>
        private void SelectRow(int index) {
            if ((index < rows.Count) & (index >= 0)) {
                Xceed.Grid.DataRow row = grid.DataRows[index];
                if (!row.IsSelected) {
                    grid.SelectedRows.Clear();
                    row.IsSelected = true;
                    grid.CurrentRow = row;
                    row.BringIntoView();
                }
            }
        }
        
        /// <summary>
        /// Turns a displayed record number into a page index; for example, with Minimum 41 and
        /// Value 45, the index is 4.
        /// </summary>
        private void OnRowNumberChanged(object sender, System.EventArgs e) {
            int index = ((int)((rowNumberUpDown.Value - rowNumberUpDown.Minimum)));
            SelectRow(index);
        }
        
        /// <summary>
        /// Saves the detail view's edits into the current row before marking it passed; reject does
        /// not save.
        /// </summary>
        private void OnAcceptClick(object sender, System.EventArgs e) {
            SaveDetail();
            SetSelectedState(ReportRow.ResultState.Passed);
        }
        
        private void OnRejectClick(object sender, System.EventArgs e) {
            SetSelectedState(ReportRow.ResultState.Failed);
        }
        
        /// <summary>
        /// Advances to the next row only when at most one row is selected, so a multi-row selection
        /// stays in place after marking.
        /// </summary>
        private void SetSelectedState(ReportRow.ResultState state) {
            foreach (Xceed.Grid.DataRow row in grid.SelectedRows) {
                SetState(row.Index, state);
                ((Xceed.Grid.VisualGridElement)(row)).Invalidate();
            }
            if (grid.SelectedRows.Count <= 1) {
                SelectNextRow();
            }
        }
        
        /// <summary>
        /// Selects the row after the highest selected index; with nothing selected, lastIndex stays
        /// -1 and row 0 is selected.
        /// </summary>
        private void SelectNextRow() {
            int lastIndex = -1;
            foreach (Xceed.Grid.DataRow row in grid.SelectedRows) {
                if (lastIndex < row.Index) {
                    lastIndex = row.Index;
                }
            }

            SelectRow(lastIndex + 1);
        }

        private void UpdateStatusCells() {
            for (int index = 0; index < rows.Count; index++) {
                UpdateStatusCell(index);
            }
        }
        
        /// <summary>
        /// Keeps the row's state and its status cell colors in step.
        /// </summary>
        private void SetState(int index, ReportRow.ResultState state) {
            ((ReportRow)(rows[index])).State = state;
            UpdateStatusCell(index);
        }
        
        /// <summary>
        /// The foreground comes from the row's state; the background is resolved by the row against
        /// statusBackColor.
        /// </summary>
        private void UpdateStatusCell(int index) {
            ((Xceed.Grid.CellRow)(grid.DataRows[index])).Cells[statusColumnName].ForeColor = ((rows[index] as ReportRow)).GetStateColor();
            ((Xceed.Grid.CellRow)(grid.DataRows[index])).Cells[statusColumnName].BackColor = ((rows[index] as ReportRow)).ResolveColor(statusBackColor);
        }
        
        /// <summary>
        /// The start value affects only the generated numbers: Load passes Deferred and Reload
        /// passes 0. keyColumn is -1 when the table has no key column, and it is passed to
        /// CreateItem as is.
        /// </summary>
        private void BuildRows(int start) {
            int keyColumn = table.Columns.IndexOf(App.Resources.StringTable.KeyColumn());
            System.Collections.ArrayList ruleIndexes = new System.Collections.ArrayList();
            int groupIndex = 0;
            foreach (object group in pageState.Groups) {
                if (((Rule) group).Elements.Count != 0) {
                    ruleIndexes.Add((object) groupIndex);
                }
                groupIndex++;
            }
            ruleColumns = ((int[])(ruleIndexes.ToArray(typeof(int))));
            rows = new System.Collections.ArrayList();
            {
                int rowIndex = 0;
                {
                    // Computed once and shared by every item built in this pass.
                    object[] arguments = CreateItemArguments();

                    foreach (System.Data.DataRow dataRow in table.Rows) {
                        // The number is empty when SkipNumbering is set or AssignNumbers is not.
                        // Otherwise it is formatted from the clock, the document and the record
                        // position; for example, with start 40 the third row uses 42.
                        string number = pageState.Options.SkipNumbering.IsSet() || !pageState.Options.AssignNumbers.IsSet() ? App.Resources.StringTable.EmptyText() : dataSource.Format(Formatter.Now, pageState, rowIndex + start);
                        ReportRow item = CreateItem(pageState, dataRow, ruleColumns, keyColumn, number, arguments);
                        
                        if (Host != null && Host.Layout != null) {
                            Host.Layout.Register(item);
                        }
                        
                        rows.Add((object) item);
                        rowIndex++;
                    }
                }
            }
        }

        /// <summary>
        /// The base returns null, yet every later use of rows reads ReportRow members, so a
        /// subclass that feeds the grid must return an item here.
        /// </summary>
        protected virtual ReportRow CreateItem(Document2 document, System.Data.DataRow row, int[] columns, int keyColumn, string number, object[] arguments) { return null; }

        protected virtual object[] CreateItemArguments() { return null; }

        /// <summary>
        /// Hook that Load runs after storing its arguments and before filling the table; Reload
        /// does not call it.
        /// </summary>
        protected virtual void OnBeforeLoad() { }
        
        /// <summary>
        /// Any selection other than exactly one row disables the detail view. A single row syncs
        /// the spinner, whose change handler finds the row already selected, and then shows that
        /// row's detail.
        /// </summary>
        private void OnSelectedRowsChanged(object sender, System.EventArgs e) {
            if (grid.SelectedRows.Count != 1) {
                DetailEnabled = false;
                return;
            }
            
            int index = ((Xceed.Grid.DataRow)(grid.SelectedRows[0])).Index;
            rowNumberUpDown.Value = ((decimal)(index)) + this.rowNumberUpDown.Minimum;
            DetailEnabled = true;

            ReportRow row = ((ReportRow)(rows[index]));

            ShowDetail(row);
        }
        
        /// <summary>
        /// Passes the previous row's status to the old view's OnBind, fetches a view for the new
        /// row's ValueType, lays it out, then passes the new row's status to OnUnbind.
        /// </summary>
        private void ShowDetail(ReportRow row) {
            previousRow = currentRow;
            currentRow = row;

            if (detailView != null && previousRow != null) {
                detailView.OnBind(previousRow.GetStatus());
            }

            System.Type viewType = currentRow == null ? null : currentRow.ValueType;
            detailView = GetDetailView(viewType);
            LayoutDetailView();
            
            if (detailView != null) {
                detailView.OnUnbind(row.GetStatus());
            }
        }
        
        /// <summary>
        /// Works only with a single selected row. It writes GetExposureRecipients into the current
        /// row's ValueType, passes the row's status to OnBind, and invalidates the grid row so it
        /// repaints.
        /// </summary>
        private void SaveDetail() {
            if (grid.SelectedRows.Count == 1) {
                Xceed.Grid.DataRow selected = ((Xceed.Grid.DataRow)(grid.SelectedRows[0]));
                if (currentRow != null && detailView != null) {
                    currentRow.ValueType = detailView.GetExposureRecipients();
                    detailView.OnBind(currentRow.GetStatus());
                }

                ((Xceed.Grid.VisualGridElement)(selected)).Invalidate();
            }
        }

        /// <summary>
        /// Write-only switch for the detail view, when one exists, and for the row-number spinner.
        /// </summary>
        private bool DetailEnabled {
            set {
                if (detailView != null) {
                    detailView.Enabled = value;
                }
                rowNumberUpDown.Enabled = value;
            }
        }
        
        /// <summary>
        /// Ctrl+C copies the cell value's text, asking the clipboard to keep it after the
        /// application exits.
        /// </summary>
        private void OnCellKeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
            if (e.Control && e.KeyCode == System.Windows.Forms.Keys.C) {
                System.Windows.Forms.Clipboard.SetDataObject(((object)(((Xceed.Grid.Cell)(sender)).Value)).ToString(), true);
            }
        }
        
        /// <summary>
        /// Ignored while a fill is running. After reloading, it closes the host when contentPanel's
        /// parent is an IEditorSession.
        /// </summary>
        private void OnLoadAllClick(object sender, System.EventArgs e) {
            if (loading) {
                return;
            }
            Reload();
            if (typeof(IEditorSession).IsAssignableFrom(contentPanel.Parent.GetType())) {
                ((IEditorSession)(contentPanel.Parent)).Close();
            }
        }
        
        /// <summary>
        /// Unlike Load, it fills every record from Deferred without a limit and restarts numbering
        /// at 0. The spinner range runs from 1 to the row count. The filter is applied at once,
        /// which also paints the status cells. Exceptions from FillTable reach the caller here.
        /// </summary>
        public void Reload() {
            table = new System.Data.DataTable();
            FillTable(dataSource, table, pageState.Deferred);
            BuildRows(0);

            grid.BeginInit();
            ResetGrid();
            grid.DataSource = rows;
            ConfigureColumns(grid.Columns);
            foreach (object cell in ((Xceed.Grid.CellRow)(grid.DataRowTemplate)).Cells) {
                ((Xceed.Grid.VisualGridElement)((Xceed.Grid.Cell)(cell))).KeyDown += new System.Windows.Forms.KeyEventHandler(OnCellKeyDown);
            }
            grid.EndInit();
            rowNumberUpDown.Minimum = 1;
            rowNumberUpDown.Maximum = rows.Count;
            rowNumberUpDown.Value = rowNumberUpDown.Minimum;

            ApplyFilter();
            grid.Refresh();
            // The freshly loaded and filtered rows count as the host's clean state.
            if (typeof(IEditorSession).IsAssignableFrom(contentPanel.Parent.GetType())) {
                ((IEditorSession)(contentPanel.Parent)).IsDirty = false;
            }
        }
        
        /// <summary>
        /// Measures the rendered width of the page number text and places the suffix label 4 px to
        /// its right, so the suffix follows numbers of any length.
        /// </summary>
        private void OnPageNumberTextChanged(object sender, System.EventArgs e) {
            System.Drawing.Graphics graphics = pageNumberLabel.CreateGraphics();
            System.Drawing.StringFormat format = new System.Drawing.StringFormat();
            System.Drawing.CharacterRange[] ranges = new System.Drawing.CharacterRange[] {
                new System.Drawing.CharacterRange(0, pageNumberLabel.Text.Length)
            };

            format.SetMeasurableCharacterRanges(ranges);
            System.Drawing.RectangleF layout = new System.Drawing.RectangleF(new System.Drawing.PointF(0F, 0F), graphics.MeasureString(pageNumberLabel.Text, pageNumberLabel.Font));
            System.Drawing.RectangleF bounds = graphics.MeasureCharacterRanges(pageNumberLabel.Text, pageNumberLabel.Font, layout, format)[0].GetBounds(graphics);
            int textWidth = ((int)(bounds.Width));
            pageSuffixLabel.Location = new System.Drawing.Point(pageNumberLabel.Location.X + textWidth + 4, pageSuffixLabel.Location.Y);
        }

        /// <summary>
        /// Predicate LayoutDetailView uses to find a control other than the current view.
        /// </summary>
        private bool IsNotDetailView(System.Windows.Forms.Control control) {
            return !control.Equals(detailView);
        }
    }
}
