/*
 * Shows one block of source rows as preview rows in a grid, where the user approves, rejects or
 * edits each row before import. DataLoad stores the source and settings. It fills a DataTable from
 * the source on a worker thread while pumping UI messages, then turns each table row into a
 * PreviewRowBase through the overridable CreatePreviewRow. It binds those rows to the grid and
 * sets the row-number spinner range. Selecting a single grid row loads its item into a
 * type-specific panel, after first saving the previously shown item back. DoOkAll instead loads
 * every remaining row, approves each one that CheckIfRowCanBeParsed accepts, and tells the parent
 * step to continue.
 */
#nullable disable
namespace GALRIRIX.Economic.Import
{
    using OBVEVO.Common.CS;
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Linq;
    using System.Threading;
    using System.Windows.Forms;
    using Xceed.Grid;
    using Xceed.Grid.Collections;
    using Xceed.Utils.Collections;

    public class Step_ParseRowsBase : UserControl
    {
        /// <summary>
        /// Static, so every instance shares it and it can be replaced in one place; BuildPreview
        /// stamps its Now into each import note.
        /// </summary>
        public static ITimeProvider m_TimeProvider = (ITimeProvider) new SimpleTimeProvider();
        private Button btnApproveAll;
        private Button btnApprove;
        private Button btnReject;
        private GridControl grid;
        private GroupByRow groupByRow1;
        private ColumnManagerRow columnManagerRow1;
        private Xceed.Grid.DataRow dataRow1;
        private Label lRowNumber;
        private NumericUpDown txtRowNumber;
        private Button btnClearAll;
        private Button btnOkAll;
        private Container components = null;
        private DataTable m_table = (DataTable) null;
        /// <summary>
        /// grid_PrepareColumns and SetRowStatus both find the status column by this name, so the
        /// bound preview rows must yield a column called this.
        /// </summary>
        private string statusColumnName = "Approved";
        /// <summary>
        /// Holds one PreviewRowBase per row of m_table, in the same order, so index i means the
        /// same row in previewRows, m_table.Rows and grid.DataRows; ApproveAll and SetRowStatus
        /// rely on that alignment.
        /// </summary>
        private System.Collections.ArrayList previewRows;
        /// <summary>
        /// Position k holds the index into m_Settings.columns of the k-th column that has at least
        /// one parser, and that column titles grid column ValueForColumn{k}; with parsers only on
        /// columns 1 and 3 the map is [1, 3].
        /// </summary>
        private int[] cvcoltranslationmap;
        protected ISource m_Source;
        protected SettingsBase m_Settings;
        /// <summary>
        /// Set by DataLoad; it caps a block fill and is the divisor for the block number shown in
        /// lblsrc.
        /// </summary>
        private int ROWS_PER_BLOCK;
        private Label lblsrc2;
        private Label lblsrc;
        private Label lblsrc1;
        /// <summary>
        /// Captured from the grid in grid_PrepareColumns and passed to StatusBackColor as the base
        /// tone for status cells.
        /// </summary>
        private Color savedWindowTone = Color.FromName("Window");
        private Panel pnlTop;
        private Panel pnlGrid;
        private Panel pnlBottom;
        private Panel pnlView;
        public Panel pnl;
        /// <summary>
        /// Fallback selector for GetPanelItem; the base returns null, so there is then no edit
        /// panel.
        /// </summary>
        protected virtual ISelectPanelItem DefaultSelectPanelItem => (ISelectPanelItem) null;

        protected virtual bool IsVisibleFieldName => true;

        protected virtual bool IsVisibleFieldType => true;

        /// <summary>
        /// Prefers the selector in the parent's ImportSettings and uses DefaultSelectPanelItem only
        /// when that is missing; returns null when neither exists. type is null when no preview row
        /// has been selected yet.
        /// </summary>
        protected PanelItem GetPanelItem(Type type)
        {
            ISelectPanelItem selectPanelItem = (ISelectPanelItem) null;
            selectPanelItem = this.StepAssembly == null || this.StepAssembly.ImportSettings == null || this.StepAssembly.ImportSettings.SelectPanelItem == null ? this.DefaultSelectPanelItem : this.StepAssembly.ImportSettings.SelectPanelItem;
            return selectPanelItem != null ? selectPanelItem.SelectPanel(type) : (PanelItem) null;
        }

        /// <summary>
        /// Null unless pnl's current parent implements IStepAssembly; most callers test for null
        /// before using it.
        /// </summary>
        protected IStepAssembly StepAssembly => this.pnl.Parent as IStepAssembly;

        /// <summary>
        /// Builds the grid in code from the template and header rows that InitializeComponent
        /// created, so it must run after InitializeComponent; the grid fills pnlGrid inside
        /// 20-pixel side padding.
        /// </summary>
        protected void LoadGrid()
        {
            this.grid = new GridControl();
            this.grid.AllowCellNavigation = true;
            this.grid.Dock = DockStyle.Fill;
            this.grid.DataRowTemplate = this.dataRow1;
            this.grid.FixedHeaderRows.Add((Row) this.groupByRow1);
            this.grid.FixedHeaderRows.Add((Row) this.columnManagerRow1);
            this.grid.HideSelection = false;
            this.grid.InactiveSelectionBackColor = SystemColors.InactiveCaption;
            this.grid.Name = "grid";
            this.grid.TabIndex = 7;
            this.grid.SelectedRowsChanged += new EventHandler(this.grid_SelectedRowsChanged);
            this.pnlGrid.Controls.Add((Control) this.grid);
            this.pnlGrid.Padding = new Padding(20, 0, 20, 0);
        }

        private PanelItem panelItem = (PanelItem) null;
        /// <summary>
        /// Docks the current panelItem into pnlView and sizes pnlView to it. The finally block runs
        /// even when panelItem is null and removes the panel shown before, so an item type without
        /// a panel leaves pnlView empty.
        /// </summary>
        protected void LoadPanelItem()
        {
            try
            {
                if (this.panelItem == null)
                    return;
                this.panelItem.Dock = DockStyle.Fill;
                this.panelItem.AutoScroll = false;
                this.panelItem.Name = "ucontrol";
                this.panelItem.TabIndex = 9;
                this.pnlView.Size = this.panelItem.Size;
                this.pnlView.Controls.Add((Control) this.panelItem);
            }
            finally
            {
                // Picks the first control that is not the current panel, that is the one added on
                // the previous call, and removes it.
                Control control = this.pnlView.Controls.Cast<Control>().FirstOrDefault<Control>((Func<Control, bool>) (c => !Equals((object) c, (object) this.panelItem)));
                if (control != null)
                    this.pnlView.Controls.Remove(control);
                this.pnlView.ResumeLayout(true);
            }
        }

        /// <summary>
        /// Order matters: LoadGrid needs the rows built by InitializeComponent, and LoadPanelItem
        /// needs pnlView.
        /// </summary>
        public Step_ParseRowsBase()
        {
            this.InitializeComponent();
            this.LoadGrid();
            this.LoadPanelItem();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Re-attaches the template row and both header rows after Clear so the grid can be
        /// rebound; DataLoad and DoOkAll call it between BeginInit and EndInit.
        /// </summary>
        private void ResetGrid()
        {
            this.grid.Clear();
            this.grid.DataRowTemplate = this.dataRow1;
            this.grid.FixedHeaderRows.Add((Row) this.groupByRow1);
            this.grid.FixedHeaderRows.Add((Row) this.columnManagerRow1);
        }

        /// <summary>
        /// Designer-style layout. The Decimal bit arrays set only the low 32 bits, giving a maximum
        /// of 1000000000 and a minimum and value of 1; DataLoad replaces these bounds.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblsrc2 = new Label();
            this.lblsrc = new Label();
            this.lblsrc1 = new Label();
            this.btnOkAll = new Button();
            this.btnClearAll = new Button();
            this.btnApproveAll = new Button();
            this.txtRowNumber = new NumericUpDown();
            this.lRowNumber = new Label();
            this.btnReject = new Button();
            this.btnApprove = new Button();
            this.dataRow1 = new Xceed.Grid.DataRow();
            this.groupByRow1 = new GroupByRow();
            this.columnManagerRow1 = new ColumnManagerRow();
            this.pnlTop = new Panel();
            this.pnlGrid = new Panel();
            this.pnlBottom = new Panel();
            this.pnlView = new Panel();
            this.pnl = new Panel();
            ((ISupportInitialize) this.txtRowNumber).BeginInit();
            ((ISupportInitialize) this.dataRow1).BeginInit();
            ((ISupportInitialize) this.columnManagerRow1).BeginInit();
            this.pnlTop.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.pnl.SuspendLayout();
            this.SuspendLayout();
            this.lblsrc2.Location = new Point(151, 10);
            this.lblsrc2.Name = "lblsrc2";
            this.lblsrc2.Size = new Size(100, 16);
            this.lblsrc2.TabIndex = 19;
            this.lblsrc2.Text = "из 5";
            this.lblsrc.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Bold, GraphicsUnit.Point, (byte) 204);
            this.lblsrc.Location = new Point(139, 8);
            this.lblsrc.Name = "lblsrc";
            this.lblsrc.Size = new Size(84, 16);
            this.lblsrc.TabIndex = 18;
            this.lblsrc.Text = "2";
            this.lblsrc.TextChanged += new EventHandler(this.lblsrc_TextChanged);
            this.lblsrc1.Location = new Point(3, 10);
            this.lblsrc1.Name = "lblsrc1";
            this.lblsrc1.Size = new Size(141, 16);
            this.lblsrc1.TabIndex = 17;
            this.lblsrc1.Text = "Исходные данные порции";
            this.btnOkAll.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnOkAll.FlatStyle = FlatStyle.System;
            this.btnOkAll.Location = new Point(264, 37);
            this.btnOkAll.Name = "btnOkAll";
            this.btnOkAll.Size = new Size(207, 24);
            this.btnOkAll.TabIndex = 10;
            this.btnOkAll.Text = "Импортировать все автоматически";
            this.btnOkAll.Click += new EventHandler(this.btnOkAll_Click);
            this.btnClearAll.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnClearAll.FlatStyle = FlatStyle.System;
            this.btnClearAll.Location = new Point(14, 37);
            this.btnClearAll.Name = "btnClearAll";
            this.btnClearAll.Size = new Size(117, 24);
            this.btnClearAll.TabIndex = 5;
            this.btnClearAll.Text = "Очистить порцию";
            this.btnClearAll.Click += new EventHandler(this.btnClearAll_Click);
            this.btnApproveAll.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.btnApproveAll.FlatStyle = FlatStyle.System;
            this.btnApproveAll.Location = new Point(139, 37);
            this.btnApproveAll.Name = "btnApproveAll";
            this.btnApproveAll.Size = new Size(117, 24);
            this.btnApproveAll.TabIndex = 2;
            this.btnApproveAll.Text = "Принять порцию";
            this.btnApproveAll.Click += new EventHandler(this.btnApproveAll_Click);
            this.txtRowNumber.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.txtRowNumber.Location = new Point(494, 11);
            NumericUpDown numericUpDown1 = this.txtRowNumber;
            int[] bits1 = new int[4];
            bits1[0] = 1000000000;
            Decimal num1 = new Decimal(bits1);
            numericUpDown1.Maximum = num1;
            NumericUpDown numericUpDown2 = this.txtRowNumber;
            int[] bits2 = new int[4];
            bits2[0] = 1;
            Decimal num2 = new Decimal(bits2);
            numericUpDown2.Minimum = num2;
            this.txtRowNumber.Name = "txtRowNumber";
            this.txtRowNumber.Size = new Size(48, 20);
            this.txtRowNumber.TabIndex = 3;
            this.txtRowNumber.TextAlign = HorizontalAlignment.Center;
            NumericUpDown numericUpDown3 = this.txtRowNumber;
            int[] bits3 = new int[4];
            bits3[0] = 1;
            Decimal num3 = new Decimal(bits3);
            numericUpDown3.Value = num3;
            this.txtRowNumber.ValueChanged += new EventHandler(this.txtRowNumber_ValueChanged);
            this.lRowNumber.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.lRowNumber.FlatStyle = FlatStyle.Flat;
            this.lRowNumber.Location = new Point(150, 8);
            this.lRowNumber.Name = "lRowNumber";
            this.lRowNumber.Size = new Size(344, 23);
            this.lRowNumber.TabIndex = 4;
            this.lRowNumber.Text = "Обработка строк 100000-100000 из 1000000, текущая строка №";
            this.lRowNumber.TextAlign = ContentAlignment.MiddleRight;
            this.btnReject.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnReject.FlatStyle = FlatStyle.System;
            this.btnReject.Location = new Point(640, 11);
            this.btnReject.Name = "btnReject";
            this.btnReject.Size = new Size(85, 24);
            this.btnReject.TabIndex = 1;
            this.btnReject.Text = "Пропустить";
            this.btnReject.Click += new EventHandler(this.btnReject_Click);
            this.btnApprove.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnApprove.FlatStyle = FlatStyle.System;
            this.btnApprove.Location = new Point(548, 11);
            this.btnApprove.Name = "btnApprove";
            this.btnApprove.Size = new Size(85, 24);
            this.btnApprove.TabIndex = 0;
            this.btnApprove.Text = "Принять";
            this.btnApprove.Click += new EventHandler(this.btnApprove_Click);
            this.dataRow1.AutoHeightMode = AutoHeightMode.AllContent;
            this.groupByRow1.AllowSort = false;
            this.groupByRow1.Visible = false;
            this.columnManagerRow1.AllowSort = false;
            this.pnlTop.Controls.Add((Control) this.lblsrc2);
            this.pnlTop.Controls.Add((Control) this.lblsrc1);
            this.pnlTop.Controls.Add((Control) this.lblsrc);
            this.pnlTop.Dock = DockStyle.Top;
            this.pnlTop.Location = new Point(0, 0);
            this.pnlTop.Name = "pnlTop";
            this.pnlTop.Size = new Size(738, 38);
            this.pnlTop.TabIndex = 1;
            this.pnlGrid.Dock = DockStyle.Fill;
            this.pnlGrid.Location = new Point(0, 38);
            this.pnlGrid.Name = "pnlGrid";
            this.pnlGrid.Size = new Size(738, 0);
            this.pnlGrid.TabIndex = 2;
            this.pnlBottom.Controls.Add((Control) this.btnOkAll);
            this.pnlBottom.Controls.Add((Control) this.btnClearAll);
            this.pnlBottom.Controls.Add((Control) this.btnApprove);
            this.pnlBottom.Controls.Add((Control) this.btnApproveAll);
            this.pnlBottom.Controls.Add((Control) this.btnReject);
            this.pnlBottom.Controls.Add((Control) this.txtRowNumber);
            this.pnlBottom.Controls.Add((Control) this.lRowNumber);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Location = new Point(0, 67);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new Size(738, 73);
            this.pnlBottom.TabIndex = 3;
            this.pnlView.Dock = DockStyle.Bottom;
            this.pnlView.Location = new Point(0, -73);
            this.pnlView.Name = "pnlView";
            this.pnlView.Size = new Size(738, 140);
            this.pnlView.TabIndex = 4;
            this.pnl.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.pnl.Controls.Add((Control) this.pnlGrid);
            this.pnl.Controls.Add((Control) this.pnlView);
            this.pnl.Controls.Add((Control) this.pnlBottom);
            this.pnl.Controls.Add((Control) this.pnlTop);
            this.pnl.Location = new Point(0, 289);
            this.pnl.Name = "pnl";
            this.pnl.Size = new Size(738, 140);
            this.pnl.TabIndex = 4;
            this.Controls.Add((Control) this.pnl);
            this.Name = nameof (Step_ParseRowsBase);
            this.Size = new Size(738, 502);
            ((ISupportInitialize) this.txtRowNumber).EndInit();
            ((ISupportInitialize) this.dataRow1).EndInit();
            ((ISupportInitialize) this.columnManagerRow1).EndInit();
            this.pnlTop.ResumeLayout(false);
            this.pnlBottom.ResumeLayout(false);
            this.pnl.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// FixParsers runs first so parser changes from a subclass are in place before BuildPreview
        /// counts parsers per column. Any failure is written to the console and shown in a message
        /// box but is not rethrown, so the caller cannot detect it.
        /// </summary>
        public void DataLoad(SettingsBase settings, ISource source, int RowsPerBlock)
        {
            try
            {
                this.m_Source = source;
                this.m_Settings = settings;
                this.ROWS_PER_BLOCK = RowsPerBlock;
                this.FixParsers();
                this.LoadBlock(this.m_Settings.saved_line);
                this.BuildPreview(this.m_Settings.saved_line);
                this.grid.BeginInit();
                this.ResetGrid();
                this.grid.DataSource = (object) this.previewRows;
                this.grid_PrepareColumns(this.grid.Columns);
                foreach (Cell cell in (IEnumerable) ((CellRow) this.grid.DataRowTemplate).Cells)
                    cell.KeyDown += new KeyEventHandler(this.cellKeyDown);
                this.grid.EndInit();
                this.SetAllRowsStatus();
                // The spinner shows 1-based source line numbers after the skipped first_line rows;
                // with saved_line 100, first_line 1 and 50 preview rows the range is 102 to 151.
                this.txtRowNumber.Minimum = (Decimal) (this.m_Settings.saved_line + this.m_Settings.first_line + 1);
                this.txtRowNumber.Maximum = (Decimal) (this.m_Settings.saved_line + this.m_Settings.first_line + this.previewRows.Count);
                this.txtRowNumber.Value = this.txtRowNumber.Minimum;
                // The 1-based block number; the + 1.0 makes the division floating point, so
                // saved_line 100 with 50 rows per block gives ceiling(101 / 50) = 3.
                this.lblsrc.Text = ((int) Math.Ceiling((this.m_Settings.saved_line + 1.0) / this.ROWS_PER_BLOCK)).ToString();
                int count = this.m_Source.Count;
                this.lRowNumber.Text = string.Format("Обработка строк {0}-{1} из {2}, текущая строка №", (object) this.txtRowNumber.Minimum, (object) this.txtRowNumber.Maximum, (object) count);
                this.ShowRow(0);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// A fresh table ensures that no rows from an earlier block remain.
        /// </summary>
        private void LoadBlock(int LineNo)
        {
            this.m_table = new DataTable();
            this.FillDataTableWithBlock(this.m_Source, this.m_table, LineNo);
        }

        /// <summary>
        /// Reads every row from LineNo to the end of the source; the block variant below differs
        /// only by stopping at ROWS_PER_BLOCK.
        /// </summary>
        public void FillDataTableWithRest(ISource source, DataTable table, int LineNo) => this.fillDataTable_wait(source, table, LineNo, false);

        public void FillDataTableWithBlock(ISource source, DataTable table, int LineNo) => this.fillDataTable_wait(source, table, LineNo, true);

        /// <summary>
        /// This field and the next three carry the inputs to FillDataTable_Threaded.
        /// fillDataTable_wait sets them before starting the thread and clears the source and table
        /// afterwards, so only one fill can run at a time.
        /// </summary>
        private ISource m_source;

        private DataTable m_table1;

        private int m_LineNo;

        private bool m_onlyBlock;

        /// <summary>
        /// True while a fill runs: it is set before the worker starts and cleared in the worker's
        /// finally block. The wait loop spins on it, and the bulk buttons ignore clicks while it is
        /// set, because DoEvents lets those clicks arrive mid-fill.
        /// </summary>
        private bool FillDataTable_IsFinish = false;

        /// <summary>
        /// Holds the worker's exception so that it can be rethrown on the calling thread.
        /// </summary>
        private Exception m_fillError;

        /// <summary>
        /// Blocks the caller until the worker finishes, while sleeping 10 ms and pumping messages
        /// on each pass so the UI stays responsive; the waiter is hidden before any worker error is
        /// rethrown as an InvalidOperationException that wraps the original.
        /// </summary>
        private void fillDataTable_wait(ISource source, DataTable table, int LineNo, bool onlyBlock)
        {
            if (this.StepAssembly != null)
                this.StepAssembly.ShowWaiter();
            this.FillDataTable_IsFinish = true;
            this.m_onlyBlock = onlyBlock;
            this.m_source = source;
            this.m_table1 = table;
            this.m_LineNo = LineNo;
            this.m_fillError = (Exception) null;
            new Thread(new ThreadStart(this.FillDataTable_Threaded)).Start();
            while (this.FillDataTable_IsFinish)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }
            this.m_source = (ISource) null;
            this.m_table1 = (DataTable) null;
            if (this.StepAssembly != null)
                this.StepAssembly.HideWaiter();
            Exception fillError = this.m_fillError;
            this.m_fillError = (Exception) null;
            if (fillError != null)
                throw new InvalidOperationException(fillError.Message, fillError);
        }

        /// <summary>
        /// Adds one text column per source column name, then copies values by position from the
        /// rows starting at m_LineNo + first_line.
        /// </summary>
        public void FillDataTable_Threaded()
        {
            try
            {
                int cellsCnt = 0;
                foreach (string columnName in this.m_source.GetColumnNames())
                {
                    this.m_table1.Columns.Add(columnName);
                    ++cellsCnt;
                }
                foreach (ISourceRow exactRow in (IEnumerable) this.m_source.GetExactRows(this.m_LineNo + this.m_Settings.first_line))
                {
                    System.Data.DataRow row = this.m_table1.NewRow();
                    for (int idx = 0; idx < cellsCnt; ++idx)
                        row[idx] = exactRow.GetColumnValue(idx);
                    this.m_table1.Rows.Add(row);
                    // The check follows Add, so a block holds exactly ROWS_PER_BLOCK rows when the
                    // source has that many left.
                    if (this.m_onlyBlock && this.m_table1.Rows.Count >= this.ROWS_PER_BLOCK)
                        break;
                }
            }
            catch (Exception ex)
            {
                this.m_fillError = ex;
            }
            finally
            {
                // Cleared in finally so the wait loop ends even when the read throws.
                this.FillDataTable_IsFinish = false;
            }
        }

        /// <summary>
        /// Sets titles and widths on the status, Type and Name columns, and titles each
        /// ValueForColumn{k} from settings column cvcoltranslationmap[k]. With the map [1, 3],
        /// ValueForColumn0 takes columns[1].Name. The collection is then rebuilt holding only these
        /// columns, in this order.
        /// </summary>
        private void grid_PrepareColumns(ColumnList cols)
        {
            Column column1 = cols[cols.IndexOf(this.statusColumnName)];
            column1.Title = "Принято?";
            column1.Width = 60;
            this.savedWindowTone = this.grid.BackColor;
            Column column2 = cols[cols.IndexOf("Type")];
            column2.Title = "Тип";
            column2.Width = 50;
            column2.Visible = this.IsVisibleFieldType;
            Column column3 = cols[cols.IndexOf("Name")];
            column3.Title = "Имя/название";
            column3.Width = 200;
            column3.Visible = this.IsVisibleFieldName;
            System.Collections.ArrayList arrayList = new System.Collections.ArrayList();
            for (int index = 0; index < this.cvcoltranslationmap.Length; ++index)
            {
                Column column4 = cols[cols.IndexOf($"ValueForColumn{index}")];
                ColumnFormatBase column5 = (ColumnFormatBase) this.m_Settings.columns[this.cvcoltranslationmap[index]];
                column4.Title = column5.Name;
                arrayList.Add((object) column4);
            }
            // Any other bound column is dropped by this Clear.
            cols.Clear();
            cols.Add(column1);
            cols.Add(column2);
            cols.Add(column3);
            foreach (Column col in arrayList)
                cols.Add(col);
        }

        /// <summary>
        /// Drops the first first_line rows from the head of the table.
        /// </summary>
        private void RemoveFirstRows(DataTable _table)
        {
            for (int index = 0; index < this.m_Settings.first_line; ++index)
                _table.Rows.RemoveAt(0);
        }

        /// <summary>
        /// Lazy: approved rows are chosen at enumeration time, so later status changes are
        /// reflected.
        /// </summary>
        public IEnumerable ParsedSubjects => first_elem(this.previewRows);

        private IEnumerable<PreviewRowBase> first_elem(ArrayList arr)
        {
            foreach (PreviewRowBase r in arr)
            {
                if (r.status == PreviewRowBase.Status.isApproved)
                    yield return r;
            }
        }

        public int ParsedSubjects_Count
        {
            get
            {
                int parsedSubjectsCount = 0;
                foreach (PreviewRowBase previewRow in this.previewRows)
                {
                    if (previewRow.status == PreviewRowBase.Status.isApproved)
                        ++parsedSubjectsCount;
                }
                return parsedSubjectsCount;
            }
        }

        /// <summary>
        /// Counts every row the user has decided, whether approved or rejected.
        /// </summary>
        public int ResolvedSubjects_Count
        {
            get
            {
                int resolvedSubjectsCount = 0;
                foreach (PreviewRowBase previewRow in this.previewRows)
                {
                    if (previewRow.status != PreviewRowBase.Status.isUndefined)
                        ++resolvedSubjectsCount;
                }
                return resolvedSubjectsCount;
            }
        }

        /// <summary>
        /// Returns an empty string when the column is absent instead of failing.
        /// </summary>
        private string getRowPropertyCaseInsensetive(System.Data.DataRow row, string rowPropertyName)
        {
            int index = row.Table.Columns.IndexOf(rowPropertyName);
            return index >= 0 ? row[index].ToString() : "";
        }

        /// <summary>
        /// Ignored during a fill for the reason given at FillDataTable_IsFinish; it then repaints
        /// all status cells.
        /// </summary>
        private void btnApproveAll_Click(object sender, EventArgs e)
        {
            if (this.FillDataTable_IsFinish)
                return;
            int num = this.ApproveAll();
            this.SetAllRowsStatus();
            this.grid.Refresh();
        }

        /// <summary>
        /// Editing is switched off during the loop. Row i of m_table sets the status of
        /// previewRows[i], and the method returns the approved count; with 10 rows of which 7 pass,
        /// 7 are approved and 3 rejected.
        /// </summary>
        public int ApproveAll()
        {
            int num1 = 0;
            int num2 = 0;
            this.CurrentSubject_Enabled = false;
            foreach (System.Data.DataRow row in this.m_table.Rows)
            {
                bool rowAllowImported = this.CheckIfRowCanBeParsed(row);
                this.SetRowStatus_Enabled(num2, rowAllowImported ? PreviewRowBase.Status.isApproved : PreviewRowBase.Status.isRejected);
                if (rowAllowImported)
                    ++num1;
                ++num2;
            }
            this.CurrentSubject_Enabled = true;
            return num1;
        }

        /// <summary>
        /// Settings columns are matched to row cells by position. An empty mandatory cell rejects
        /// at once; otherwise a row passes only if some column with parsers has a value. With A
        /// mandatory without parsers and B with parsers, A "x" and B "" fails, while A "x" and B
        /// "5" passes.
        /// </summary>
        protected virtual bool CheckIfRowCanBeParsed(System.Data.DataRow row)
        {
            int columnIndex = 0;
            bool flag = true;
            foreach (ColumnFormatBase column in this.m_Settings.columns)
            {
                bool rowValueEmpty = this.CheckValueRowEmpty(row, columnIndex);
                if (column.IsMandatory & rowValueEmpty)
                    return false;
                if (column.Parsers.Count > 0 && !rowValueEmpty)
                    flag = false;
                ++columnIndex;
            }
            return !flag;
        }

        /// <summary>
        /// A cell counts as empty when it is DBNull or holds only whitespace.
        /// </summary>
        protected bool CheckValueRowEmpty(System.Data.DataRow row, int icol)
        {
            object obj = row[icol];
            return obj == DBNull.Value || obj.ToString().Trim() == "";
        }

        /// <summary>
        /// Resets only the statuses; item data edited in the panel is kept.
        /// </summary>
        private void btnClearAll_Click(object sender, EventArgs e)
        {
            foreach (PreviewRowBase previewRow in this.previewRows)
                previewRow.status = PreviewRowBase.Status.isUndefined;
            this.SetAllRowsStatus();
            this.grid.Refresh();
        }

        /// <summary>
        /// Out-of-range indices are ignored, so moving past the last row does nothing. An already
        /// selected row is left alone, which ends the loop between the spinner and selection
        /// changes.
        /// </summary>
        private void ShowRow(int num)
        {
            if (num < this.previewRows.Count & num >= 0)
            {
                Xceed.Grid.DataRow dataRow = this.grid.DataRows[num];
                if (!((Row) dataRow).IsSelected)
                {
                    this.grid.SelectedRows.Clear();
                    ((Row) dataRow).IsSelected = true;
                    this.grid.CurrentRow = (Row) dataRow;
                    ((GridElement) dataRow).BringIntoView();
                }
            }
        }

        /// <summary>
        /// Turns the spinner value into a 0-based row; with minimum 102, value 105 shows row 3.
        /// </summary>
        private void txtRowNumber_ValueChanged(object sender, EventArgs e)
        {
            int num = (int) (this.txtRowNumber.Value - this.txtRowNumber.Minimum);
            this.ShowRow(num);
        }

        /// <summary>
        /// Saves the panel's edits into the row before approving, so they are part of the approved
        /// item.
        /// </summary>
        private void btnApprove_Click(object sender, EventArgs e)
        {
            this.CurrentSubject_Save();
            this.SetStatus_Selected(PreviewRowBase.Status.isApproved);
        }

        private void btnReject_Click(object sender, EventArgs e) => this.SetStatus_Selected(PreviewRowBase.Status.isRejected);

        /// <summary>
        /// Marks every selected row, but advances only when a single row is selected, so a
        /// multi-row selection stays in place.
        /// </summary>
        private void SetStatus_Selected(PreviewRowBase.Status status)
        {
            foreach (Xceed.Grid.DataRow row in (IEnumerable) this.grid.SelectedRows)
            {
                this.SetRowStatus_Enabled(row.Index, status);
                ((VisualGridElement) row).Invalidate();
            }
            if (((ListBase) this.grid.SelectedRows).Count > 1)
                return;
            this.ShowNextUnresolvedRow();
        }

        /// <summary>
        /// Moves to the row after the highest selected index whatever its status; with nothing
        /// selected, num stays -1 and row 0 is shown.
        /// </summary>
        private void ShowNextUnresolvedRow()
        {
            int num = -1;
            foreach (Xceed.Grid.DataRow row in (IEnumerable) this.grid.SelectedRows)
            {
                if (num < row.Index)
                    num = row.Index;
            }
            this.ShowRow(num + 1);
        }

        /// <summary>
        /// Repaints status colours for all rows after a bulk status change.
        /// </summary>
        private void SetAllRowsStatus()
        {
            for (int index = 0; index < this.previewRows.Count; ++index)
                this.SetRowStatus(index);
        }

        private void SetRowStatus_Enabled(int iRow, PreviewRowBase.Status status)
        {
            PreviewRowBase previewRow = (PreviewRowBase) this.previewRows[iRow];
            previewRow.status = status;
            this.SetRowStatus(iRow);
        }

        /// <summary>
        /// Colours only the status cell: the foreground comes from the row, and the background is
        /// derived from the saved grid tone.
        /// </summary>
        private void SetRowStatus(int iRow)
        {
            ((GridElement) this.grid.DataRows[iRow].Cells[this.statusColumnName]).ForeColor = (this.previewRows[iRow] as PreviewRowBase).StatusForeColor;
            ((GridElement) this.grid.DataRows[iRow].Cells[this.statusColumnName]).BackColor = (this.previewRows[iRow] as PreviewRowBase).StatusBackColor(this.savedWindowTone);
        }

        /// <summary>
        /// lineNo only offsets the line passed to PrepareImportNote; DoOkAll passes 0. index1 is -1
        /// when the table has no such column. Each new row is also handed to the parent's Home
        /// before it is stored.
        /// </summary>
        private void BuildPreview(int lineNo)
        {
            int index1 = this.m_table.Columns.IndexOf("ВидКонтрагента");
            System.Collections.ArrayList arrayList = new System.Collections.ArrayList();
            int index2 = 0;
            foreach (ColumnFormatBase column in this.m_Settings.columns)
            {
                if (column.Parsers.Count != 0)
                    arrayList.Add((object) index2);
                ++index2;
            }
            this.cvcoltranslationmap = (int[]) arrayList.ToArray(typeof (int));
            this.previewRows = new System.Collections.ArrayList();
            int num = 0;
            object[] allListGroups = this.GetAllListGroups();
            foreach (System.Data.DataRow row in this.m_table.Rows)
            {
                // No note is made when OptDoNotNoteImportSource is checked or
                // OptWriteAbsolutePathForFile is unchecked.
                string fileNote = this.m_Settings.options.OptDoNotNoteImportSource.Checked || !this.m_Settings.options.OptWriteAbsolutePathForFile.Checked ? "" : this.m_Source.PrepareImportNote(Step_ParseRowsBase.m_TimeProvider.Now, this.m_Settings, num + lineNo);
                PreviewRowBase previewRow = this.CreatePreviewRow(this.m_Settings, row, this.cvcoltranslationmap, index1, fileNote, allListGroups);
                if (this.StepAssembly != null && this.StepAssembly.Home != null)
                    this.StepAssembly.Home.PreviewRow(previewRow);
                this.previewRows.Add((object) previewRow);
                ++num;
            }
        }

        /// <summary>
        /// Subclasses override this to build rows; the rest of the class reads status, colours,
        /// type and Item from what it returns.
        /// </summary>
        protected virtual PreviewRowBase CreatePreviewRow(SettingsBase settings, System.Data.DataRow orow, int[] cvmap, int itypecolumn, string note, object[] allGroups) => (PreviewRowBase) null;

        protected virtual object[] GetAllListGroups() => (object[]) null;

        protected virtual void FixParsers()
        {
        }
        /// <summary>
        /// Any selection other than exactly one row disables the panel and spinner. For a single
        /// row, the spinner is synced first; its ValueChanged reaches ShowRow, which returns at
        /// once because the row is already selected. Then that row's item is loaded.
        /// </summary>
        private void grid_SelectedRowsChanged(object sender, EventArgs e)
        {
            if (((ListBase) this.grid.SelectedRows).Count != 1)
            {
                this.CurrentSubject_Enabled = false;
            }
            else
            {
                int index = ((Xceed.Grid.DataRow) this.grid.SelectedRows[0]).Index;
                this.txtRowNumber.Value = (Decimal) index + this.txtRowNumber.Minimum;
                this.CurrentSubject_Enabled = true;
                PreviewRowBase rsb_new = (PreviewRowBase) this.previewRows[index];
                this.Form_DataFill_CurrentSubject(rsb_new);
            }
        }

        /// <summary>
        /// The row whose item the panel currently shows; rsb_last_saved holds the one shown before
        /// it.
        /// </summary>
        private PreviewRowBase rsb_saved = (PreviewRowBase) null;

        /// <summary>
        /// The outgoing row is saved through the old panel before GetPanelItem replaces it;
        /// reversing this order would write the old item's data with the new panel.
        /// </summary>
        private void Form_DataFill_CurrentSubject(PreviewRowBase new_rsb)
        {
            this.rsb_last_saved = this.rsb_saved;
            this.rsb_saved = new_rsb;
            if (this.panelItem != null && this.rsb_last_saved != null)
                this.panelItem.DataSave(this.rsb_last_saved.Item);
            System.Type type = (System.Type) null;
            if (this.rsb_saved != null)
                type = this.rsb_saved.type;
            this.panelItem = this.GetPanelItem(type);
            this.LoadPanelItem();
            if (this.panelItem == null)
                return;
            this.panelItem.DataLoad(new_rsb.Item);
        }

        /// <summary>
        /// Copies the panel's chosen type and data into the shown row, then repaints the selected
        /// grid row.
        /// </summary>
        private void CurrentSubject_Save()
        {
            if (((ListBase) this.grid.SelectedRows).Count != 1)
                return;
            Xceed.Grid.DataRow selectedRow = (Xceed.Grid.DataRow) this.grid.SelectedRows[0];
            if (this.rsb_saved != null && this.panelItem != null)
            {
                this.rsb_saved.type = this.panelItem.CurrentType;
                this.panelItem.DataSave(this.rsb_saved.Item);
            }
            ((VisualGridElement) selectedRow).Invalidate();
        }

        private PreviewRowBase rsb_last_saved = (PreviewRowBase) null;

        /// <summary>
        /// Write-only switch that enables or disables the panel and the spinner together.
        /// </summary>
        private bool CurrentSubject_Enabled
        {
            set
            {
                if (this.panelItem != null)
                    this.panelItem.Enabled = value;
                this.txtRowNumber.Enabled = value;
            }
        }

        /// <summary>
        /// Ctrl+C puts the cell's text on the clipboard and asks that it stay there after the
        /// application exits.
        /// </summary>
        private void cellKeyDown(object sender, KeyEventArgs e)
        {
            if (!e.Control || e.KeyCode != Keys.C)
                return;
            string text = ((Cell) sender).Value.ToString();
            Clipboard.SetDataObject((object) text, true);
        }

        /// <summary>
        /// Loads and approves everything, then asks the parent step to advance.
        /// </summary>
        private void btnOkAll_Click(object sender, EventArgs e)
        {
            if (this.FillDataTable_IsFinish)
                return;
            this.DoOkAll();
            if (typeof (IStepAssembly).IsAssignableFrom(this.pnl.Parent.GetType()))
                ((IStepAssembly) this.pnl.Parent).ClickNextStep();
        }

        /// <summary>
        /// Reloads from saved_line to the end of the source without a block limit, rebinds the
        /// grid, approves rows by rule and clears the parent's ParsingStarted flag.
        /// </summary>
        public void DoOkAll()
        {
            this.m_table = new DataTable();
            this.FillDataTableWithRest(this.m_Source, this.m_table, this.m_Settings.saved_line);
            this.BuildPreview(0);
            this.grid.BeginInit();
            this.ResetGrid();
            this.grid.DataSource = (object) this.previewRows;
            this.grid_PrepareColumns(this.grid.Columns);
            foreach (Cell cell in (IEnumerable) ((CellRow) this.grid.DataRowTemplate).Cells)
                cell.KeyDown += new KeyEventHandler(this.cellKeyDown);
            this.grid.EndInit();
            // The spinner now counts 1-based positions within the loaded rows rather than source
            // line numbers.
            this.txtRowNumber.Minimum = Decimal.One;
            this.txtRowNumber.Maximum = (Decimal) this.previewRows.Count;
            this.txtRowNumber.Value = this.txtRowNumber.Minimum;
            int num = this.ApproveAll();
            this.grid.Refresh();
            if (typeof (IStepAssembly).IsAssignableFrom(this.pnl.Parent.GetType()))
                ((IStepAssembly) this.pnl.Parent).ParsingStarted = false;
        }

        /// <summary>
        /// Measures the drawn width of the block number and places lblsrc2 4 pixels to its right,
        /// so the text after the number stays next to it as the number's length changes.
        /// </summary>
        private void lblsrc_TextChanged(object sender, EventArgs e)
        {
            System.Drawing.Graphics graphics = this.lblsrc.CreateGraphics();
            StringFormat format = new StringFormat();
            CharacterRange[] ranges = new CharacterRange[1]
            {
                new CharacterRange(0, this.lblsrc.Text.Length)
            };
            format.SetMeasurableCharacterRanges(ranges);
            System.Drawing.RectangleF layoutRect = new System.Drawing.RectangleF(new PointF(0.0f, 0.0f), graphics.MeasureString(this.lblsrc.Text, this.lblsrc.Font));
            int width = (int) graphics.MeasureCharacterRanges(this.lblsrc.Text, this.lblsrc.Font, layoutRect, format)[0].GetBounds(graphics).Width;
            this.lblsrc2.Location = new Point(this.lblsrc.Location.X + width + 4, this.lblsrc2.Location.Y);
        }
    }
}
