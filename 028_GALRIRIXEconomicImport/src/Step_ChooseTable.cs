/*
 * Shows a wizard step where the user picks which sheet or table of a source batch to import and
 * the row to start from, with a preview grid of the first rows. DataLoad stores the batch and
 * settings and fills the table combo box. Its selection handler loads up to MaxRowInTable rows
 * into a DataTable on a worker thread while pumping UI messages, then binds that table to the grid
 * and resets the first-line spinner. Clicking a row or changing the spinner grays the rows above
 * the start row. DataSave writes the chosen sheet and first line back to the settings and names
 * the column formats from the source or from a chosen row. For CSV-type sources the sheet and
 * first-line controls are hidden, and a button opens a properties dialog whose result is saved
 * into the settings and reapplied.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using log4net;

using GALRIRIX.Economic.Import.CsvUserControl;

using Xceed.Grid;

namespace GALRIRIX.Economic.Import
{
    /// <summary>
    /// The first step to import the data.
    /// This step allows you to set the first line of the table to import.
    /// </summary>
    public class Step_ChooseTable : System.Windows.Forms.UserControl
            , CsvUserControl.IApply
    {
        #region Поля

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Created once with the control and reused on every CSV button click; Dispose drops the
        /// reference.
        /// </summary>
        private CsvUserControl.CSVPropertyForm csvPropForm = new CsvUserControl.CSVPropertyForm();

        /// <summary>
        /// Contains Data Setting
        /// </summary>
        private SettingsBase mSett;

        /// <summary>
        /// File Name
        /// </summary>
        String m_FileName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IStepAssembly m_StepAssembly = null;
        public GALRIRIX.Economic.Import.IStepAssembly StepAssembly
        {
            get { return m_StepAssembly; }
            set { m_StepAssembly = value; }
        }

        int theRecordCount;

        private System.Windows.Forms.Button btnCSVProperty;
        private System.Windows.Forms.Panel CsvPanel;
        private System.Windows.Forms.LinkLabel LoadCSVLink;

        private System.Windows.Forms.Label lTableName;
        private System.Windows.Forms.ComboBox cboxTableNames;
        private System.Windows.Forms.Panel pnlFirstLine;

        private System.Windows.Forms.NumericUpDown ctrlFirstLine;
        private System.Windows.Forms.Label lFirstLine;
        public System.Windows.Forms.Panel pnl;


        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Label lGrid;
        private GroupByRow groupByRow2;
        private ColumnManagerRow columnManagerRow2;
        private Xceed.Grid.DataRow dataRow2;
        private Xceed.Grid.GridControl gridData;
        private ISourceBatch m_source_batch;

        /// <summary>
        /// Backing value for ChoosingFirstLineEnabled; set it through the property so the layout
        /// and grid caption follow.
        /// </summary>
        private bool m_ChoosingFirstLineEnabled = false;

        #endregion


        public Step_ChooseTable()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Must run before any handler here, since they all read the batch and settings stored in
        /// these fields.
        /// </summary>
        public void DataLoad(ISourceBatch source_batch, SettingsBase settings)
        {

            mSett = settings;
            m_source_batch = source_batch;
            theRecordCount = source_batch.GetSource(0).Count;

            // Runs before the combo box is filled, so the row-click wiring done during the
            // selection-driven preview already sees ChoosingFirstLineEnabled.
            Load();

            // Selecting the index fires cboxTableNames_SelectedIndexChanged, which builds the
            // preview, sets the spinner's Maximum to the preview row count and resets it to 1; the
            // next line then restores the saved line.
            Load_cboxTableNames(settings.start_page);
            // Settings hold a 0-based line and the spinner is 1-based: first_line 4 shows as 5,
            // clamped to the preview row count.
            ctrlFirstLine.Value = Math.Min(settings.first_line + 1, ctrlFirstLine.Maximum);
            bool Is_CSV = settings.type == SourceType.CSV ||
                settings.type == SourceType.OpenOfficeScv ||
                settings.type == SourceType.CSV_AO;

            // Done after Load, so for CSV sources this overrides the first-line panel visibility
            // that ChoosingFirstLineEnabled chose.
            pnlFirstLine.Visible = !Is_CSV;
            lTableName.Visible = !Is_CSV;
            cboxTableNames.Visible = !Is_CSV;
            CsvPanel.Visible = Is_CSV;
            if (Is_CSV)
                m_FileName = settings.file_name;

        }

        public void DataSave(SettingsBase settings)
        {
            // Converts back to 0-based: spinner 5 gives first_line 4.
            settings.first_line = (int)ctrlFirstLine.Value - 1;

            // Picking another sheet discards the column formats configured for the previous one.
            if (settings.start_page != cboxTableNames.SelectedIndex)
                settings.columns.Clear();

            settings.start_page = cboxTableNames.SelectedIndex;

            ISource source = m_source_batch.GetSource(cboxTableNames.SelectedIndex);
            ISourceRow names_row = null;
            // The enumerator lands on row index max(first_line - 1, 0); for example first_line 3
            // (spinner 4) gives row index 2, the row just above the start row.
            if (m_source_batch.WantChooseFirstLine)
            {
                IEnumerator gen = source.GetRows().GetEnumerator();
                gen.MoveNext();
                for (int i = 0; i < settings.first_line - 1; i++)
                    gen.MoveNext();
                names_row = (ISourceRow)gen.Current;
            }

            // When the column count differs, the list is rebuilt; otherwise existing formats are
            // kept by position and only their names refreshed.
            if (settings.columns.Count != ((IList)source.GetColumnNames()).Count)
                settings.columns = new ArrayList();

            int ii = 0;
            foreach (String name in source.GetColumnNames())
            {
                ColumnFormatBase res;
                if (ii < settings.columns.Count)
                    res = (ColumnFormatBase)settings.columns[ii];
                else
                {
                    res = settings.CreateColumn();
                    settings.columns.Add(res);
                }
                // A null name from the source means the column is named from the cell at the same
                // index in names_row.
                res.Name = name == null ? names_row.GetColumnValue(ii) : name;
                ii++;
            }
        }

        private void Load()
        {
            lTableName.Text = m_source_batch.SourceTitle;
            ChoosingFirstLineEnabled = m_source_batch.WantChooseFirstLine;
        }

        /// <summary>
        /// With the panel at X 338 and width 255, enabling gives the combo box width 338 - 60 =
        /// 278, ending at the panel's left edge; disabling gives 338 + 255 - 88 = 505, spanning
        /// over the hidden panel.
        /// </summary>
        private bool ChoosingFirstLineEnabled
        {
            get { return m_ChoosingFirstLineEnabled; }
            set
            {
                m_ChoosingFirstLineEnabled = value;

                if (m_ChoosingFirstLineEnabled)
                {
                    pnlFirstLine.Visible = true;
                    cboxTableNames.Location = new Point(60, 12);
                    cboxTableNames.Size = new Size(pnlFirstLine.Location.X - 60, 21);
                    lGrid.Text = "Предварительный просмотр данных; нажмите мышкой на строке, с которой следует начать импорт";
                }
                else
                {
                    pnlFirstLine.Visible = false;
                    cboxTableNames.Location = new Point(88, 12);

                    cboxTableNames.Size = new Size(pnlFirstLine.Location.X + pnlFirstLine.Width - 88, 21);
                    lGrid.Text = "Предварительный просмотр данных";
                }
            }
        }

        public void Close()
        {
            if (m_source_batch != null)
                m_source_batch.Dispose();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            if (m_source_batch != null)
                m_source_batch.Dispose();
            base.Dispose(disposing);
            this.csvPropForm = null;            
        }

        #region Component Designer generated code
        private void InitializeComponent()
        {
            this.LoadCSVLink = new System.Windows.Forms.LinkLabel();
            this.CsvPanel = new System.Windows.Forms.Panel();
            this.btnCSVProperty = new System.Windows.Forms.Button();
            this.cboxTableNames = new System.Windows.Forms.ComboBox();
            this.lGrid = new System.Windows.Forms.Label();
            this.lFirstLine = new System.Windows.Forms.Label();
            this.ctrlFirstLine = new System.Windows.Forms.NumericUpDown();
            this.pnl = new System.Windows.Forms.Panel();
            this.pnlFirstLine = new System.Windows.Forms.Panel();
            this.lTableName = new System.Windows.Forms.Label();
            this.gridData = new Xceed.Grid.GridControl();
            this.dataRow2 = new Xceed.Grid.DataRow();
            this.groupByRow2 = new Xceed.Grid.GroupByRow();
            this.columnManagerRow2 = new Xceed.Grid.ColumnManagerRow();
            ((System.ComponentModel.ISupportInitialize)(this.ctrlFirstLine)).BeginInit();
            this.pnl.SuspendLayout();
            this.pnlFirstLine.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridData)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow2)).BeginInit();
            this.SuspendLayout();
            //
            // cboxTableNames
            // 
            this.cboxTableNames.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)); this.cboxTableNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboxTableNames.Location = new System.Drawing.Point(88, 12);
            this.cboxTableNames.MaxDropDownItems = 15;
            this.cboxTableNames.Name = "cboxTableNames";
            this.cboxTableNames.Size = new System.Drawing.Size(62, 21);
            this.cboxTableNames.TabIndex = 1;
            this.cboxTableNames.SelectedIndexChanged += new System.EventHandler(this.cboxTableNames_SelectedIndexChanged);
            // 
            // lGrid
            // 
            this.lGrid.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lGrid.Location = new System.Drawing.Point(16, 48);
            this.lGrid.Name = "lGrid";
            this.lGrid.Size = new System.Drawing.Size(560, 16);
            this.lGrid.TabIndex = 3;
            this.lGrid.Text = "Предварительный просмотр (первые 50 из 200)";
            // 
            // lFirstLine
            // 
            this.lFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.lFirstLine.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lFirstLine.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lFirstLine.Location = new System.Drawing.Point(6, 16);
            this.lFirstLine.Name = "lFirstLine";
            this.lFirstLine.Size = new System.Drawing.Size(172, 13);
            this.lFirstLine.TabIndex = 0;
            this.lFirstLine.Text = "Начинать импорт со строки:";
            // 
            // ctrlFirstLine
            // 
            this.ctrlFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.ctrlFirstLine.Location = new System.Drawing.Point(186, 12);
            this.ctrlFirstLine.Maximum = new decimal(new int[] {
            1000000000,
            0,
            0,
            0});
            this.ctrlFirstLine.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctrlFirstLine.Name = "ctrlFirstLine";
            this.ctrlFirstLine.Size = new System.Drawing.Size(60, 20);
            this.ctrlFirstLine.TabIndex = 1;
            this.ctrlFirstLine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.ctrlFirstLine.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.ctrlFirstLine.ValueChanged += new System.EventHandler(this.ctrlFirstLine_ValueChanged);
            // 
            // pnl
            // 
            this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnl.Controls.Add(this.cboxTableNames);
            this.pnl.Controls.Add(this.pnlFirstLine);
            this.pnl.Controls.Add(this.lTableName);
            this.pnl.Controls.Add(gridData);
            this.pnl.Controls.Add(this.lGrid);
            this.pnl.Controls.Add(this.CsvPanel);
            this.pnl.Location = new System.Drawing.Point(0, 0);
            this.pnl.Name = "pnl";
            this.pnl.Size = new System.Drawing.Size(600, 420);
            this.pnl.TabIndex = 0;
            // 
            // pnlFirstLine
            // 
            this.pnlFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right));
            this.pnlFirstLine.Controls.Add(this.ctrlFirstLine);
            this.pnlFirstLine.Controls.Add(this.lFirstLine);
            this.pnlFirstLine.Location = new System.Drawing.Point(338, 0);
            this.pnlFirstLine.Name = "pnlFirstLine";
            this.pnlFirstLine.Size = new System.Drawing.Size(255, 40);
            this.pnlFirstLine.TabIndex = 2;
            // 
            // lTableName
            // 
            this.lTableName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lTableName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.lTableName.Location = new System.Drawing.Point(16, 16);
            this.lTableName.Name = "lTableName";
            this.lTableName.Size = new System.Drawing.Size(80, 16);
            this.lTableName.TabIndex = 0;
            this.lTableName.Text = "Справочник";
            // 
            // gridData
            // 
            this.gridData.AllowCellNavigation = true;
            this.gridData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gridData.DataRowTemplate = this.dataRow2;
            this.gridData.FixedHeaderRows.Add(this.groupByRow2);
            this.gridData.FixedHeaderRows.Add(this.columnManagerRow2);
            this.gridData.Location = new System.Drawing.Point(16, 64);
            this.gridData.Name = "gridData";
            this.gridData.Size = new System.Drawing.Size(568, 344);
            this.gridData.SynchronizeDetailGrids = false;
            this.gridData.TabIndex = 4;
            // 
            // dataRow2
            // 
            this.dataRow2.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            this.dataRow2.CanBeCurrent = false;
            // 
            // groupByRow2
            // 
            this.groupByRow2.AllowGroupingModification = false;
            this.groupByRow2.AllowSort = false;
            this.groupByRow2.RowSelector.AllowDrop = false;
            this.groupByRow2.Visible = false;
            this.groupByRow2.VisibleWhenCollapsed = false;
            // 
            // columnManagerRow2
            // 
            this.columnManagerRow2.AllowSort = false;
            // 
            // Step_ChooseTable
            // 
            this.Controls.Add(pnl);
            this.Name = "Step_ChooseTable";
            this.Size = new System.Drawing.Size(600, 420);
            ((System.ComponentModel.ISupportInitialize)(this.ctrlFirstLine)).EndInit();
            this.pnl.ResumeLayout(false);
            this.pnlFirstLine.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridData)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRow2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow2)).EndInit();
            this.ResumeLayout(false);
            // 
            // CsvPanel
            // 
            this.CsvPanel.Location = new System.Drawing.Point(16, 15);
            this.CsvPanel.Name = "CsvPanel";
            this.CsvPanel.Size = new System.Drawing.Size(500, 100);
            this.CsvPanel.TabIndex = 10;
            this.CsvPanel.Controls.Add(btnCSVProperty);
            this.CsvPanel.Controls.Add(LoadCSVLink);
            // 
            // btnCSVProperty
            // 
            this.btnCSVProperty.Location = new System.Drawing.Point(0, 0);
            this.btnCSVProperty.Name = "CsvProperty";
            this.btnCSVProperty.Size = new System.Drawing.Size(300, 23);
            this.btnCSVProperty.TabIndex = 10;
            this.btnCSVProperty.Text = "Настройка параметров кодировки и разметки";
            this.btnCSVProperty.UseVisualStyleBackColor = true;
            this.btnCSVProperty.Click += new System.EventHandler(CsvPropertyButtonClick);
            // 
            // LoadCSVLink
            // 
            this.LoadCSVLink.Location = new System.Drawing.Point(btnCSVProperty.Width + 5, 3);
            this.LoadCSVLink.Name = "CsvLoad";
            this.LoadCSVLink.TabIndex = 10;
            this.LoadCSVLink.Size = new System.Drawing.Size(400, 20);
            this.LoadCSVLink.Text = "Загрузить настройки из файла";
            this.LoadCSVLink.Visible = false;
            this.LoadCSVLink.Click += new System.EventHandler(LoadCSVClick);

        }

        #endregion

        #region встроенные события

        /// <summary>
        /// Refills the list from the batch; setting SelectedIndex triggers the preview. With no
        /// names, nothing is selected and no preview loads. Errors are logged and rethrown.
        /// </summary>
        private void Load_cboxTableNames(int SelectedIndex)
        {
            try
            {
                cboxTableNames.Items.Clear();
                IEnumerable names = m_source_batch.GetSourceNames();
                foreach (String name in names)
                    cboxTableNames.Items.Add(name);
                if (cboxTableNames.Items.Count > 0)
                    cboxTableNames.SelectedIndex = SelectedIndex;
            }
            catch (Exception ex)
            {
                log.Warn("Error : Load_cboxTableNames", ex);
                throw ex;
            }
        }

        /// <summary>
        /// After Clear, puts back the designer's data-row template and both fixed header rows so
        /// every preview is bound with the same layout.
        /// </summary>
        private void PrepareGridToLoad()
        {
            gridData.Clear();
            gridData.DataRowTemplate = dataRow2;
            gridData.FixedHeaderRows.Add(groupByRow2);
            gridData.FixedHeaderRows.Add(columnManagerRow2);
        }

        /// <summary>
        /// These statics pass the arguments, the busy flag and any error between the calling thread
        /// and the worker, so only one fill runs at a time across all instances.
        /// </summary>
        static bool stop;
        static ISource fragment_source;
        static DataTable fragment_table;
        static Exception fragment_error;
        static int fragment_limit;
        public const int MaxRowInTable = 50;
        /// <summary>
        /// Blocks the caller without freezing the UI by polling every 10 ms with DoEvents until the
        /// worker clears stop. It then rethrows on the calling thread any exception the worker
        /// captured.
        /// </summary>
        public static void FillDataTableFragment(ISource source, DataTable table, int MaxRowInTable)
        {
            // A fill started earlier (reached again through DoEvents) is allowed to finish first.
            while (stop)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }
            fragment_error = null;
            // Set before the thread starts so the wait loop below cannot exit before the worker
            // has run.
            stop = true;
            fragment_source = source; 
            fragment_table = table;
            fragment_limit = MaxRowInTable;
            Thread t = new Thread(new ThreadStart(FillDataTableFragment_Threaded));
            t.Start();
            while (stop)
            {
                Thread.Sleep(10);
                Application.DoEvents();
            }
            fragment_source = null;
            fragment_table = null;
            Exception error = fragment_error;
            fragment_error = null;
            if (error != null)
                throw error;
        }

        /// <summary>
        /// Adds one DataTable column per source column name, then copies each row cell by cell. The
        /// limit check comes after the row is added, so a limit of 50 leaves 51 rows; -1 means no
        /// limit.
        /// </summary>
        public static void FillDataTableFragment_Threaded()
        {
            try
            {
                try {
                    int columns = 0;
                    foreach (string source_names in fragment_source.GetColumnNames())
                    {
                        fragment_table.Columns.Add(source_names);
                        columns++;
                    }

                    foreach (ISourceRow row in fragment_source.GetRows())
                    {
                        System.Data.DataRow nrow = fragment_table.NewRow();
                    
                        for (int c = 0;c<columns;c++)
                            nrow[c] = row.GetColumnValue(c);

                        fragment_table.Rows.Add(nrow);

                        if (fragment_limit != -1 && fragment_table.Rows.Count > fragment_limit)
                            break;

                    }
                }catch (DuplicateNameException ex) {
                    // DataTable rejects repeated column names. This case is reported to the user
                    // instead of stored in fragment_error, so the caller gets no exception and a
                    // table that may be only partly filled.
                    log.Error(ex);
                    MessageBox.Show("Заголовки колонок в таблице дублируются!\n", "Не корректные данные", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }catch (Exception ex) {
                    fragment_error = ex;
                }
            } finally
            {
                // In finally so the waiting caller is always released, even on failure.
                stop = false;
            }
        }



        public static void FillDataTableForPreview (ISource source, DataTable table)
        {
            FillDataTableFragment(source, table, MaxRowInTable);
        }

        /// <summary>
        /// The index is captured first because the fill below pumps messages, and the user may
        /// change the selection meanwhile.
        /// </summary>
        private void cboxTableNames_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            int selected_index = cboxTableNames.SelectedIndex;
            ISource source = m_source_batch.GetSource(cboxTableNames.SelectedIndex);

            DataTable table = new DataTable(cboxTableNames.SelectedItem.ToString());
            FillDataTableForPreview(source, table);
            // Another sheet picked while this preview loaded has already shown its own preview.
            if (selected_index != cboxTableNames.SelectedIndex)
                return;
            // Превью первых записей
            if (MaxRowInTable > source.Count)
                lGrid.Text = String.Format("Предварительный просмотр");
            else
                lGrid.Text = String.Format("Предварительный просмотр (первые {0} из {1})", MaxRowInTable, source.Count);

            // The grid is rebuilt between BeginInit and EndInit, and the row handlers are attached
            // to the template before EndInit.
            gridData.BeginInit();
            PrepareGridToLoad();

            gridData.DataSource = Utils.CreateDataView(table);

            Set_Events_RowClick();
            gridData.EndInit();

            // An empty preview disables the spinner. Otherwise its Maximum becomes the preview row
            // count and its value 1, and the handler is called directly so the highlight applies
            // even when the value was already 1 and ValueChanged would not fire.
            if (table.Rows.Count == 0)
            {
                ctrlFirstLine.Enabled = false;
            }
            else
            {
                ctrlFirstLine.Enabled = true;
                ctrlFirstLine.Maximum = table.Rows.Count;
                ctrlFirstLine.Value = 1;
                ctrlFirstLine_ValueChanged(null, null);
            }

        }

        /// <summary>
        /// Handlers are attached to the template's row selector and cells so every data row made
        /// from it raises them, and only while first-line choosing is enabled.
        /// </summary>
        private void Set_Events_RowClick()
        {
            if (ChoosingFirstLineEnabled)
            {
                ((Xceed.Grid.VisualGridElement)((Xceed.Grid.Row)(gridData.DataRowTemplate)).RowSelector).Click += new System.EventHandler(rows2_Click);
                foreach (DataCell dataCell in ((Xceed.Grid.CellRow)(gridData.DataRowTemplate)).Cells)
                {
                    ((Xceed.Grid.VisualGridElement)(dataCell)).Click += new System.EventHandler(CellDataRow_Click);
                    ((Xceed.Grid.VisualGridElement)(dataCell)).KeyDown += new System.Windows.Forms.KeyEventHandler(dataCell_KeyDown);
                    ((Xceed.Grid.VisualGridElement)(dataCell)).DoubleClick += new EventHandler(rows_DoubleClick);
                }
            }
        }

        /// <summary>
        /// For example, FL 3 selects the row at index 2 and grays rows 0 and 1; the rest get their
        /// default color.
        /// </summary>
        private void ctrlFirstLine_ValueChanged(object sender, System.EventArgs e)
        {
            int FL = (int)ctrlFirstLine.Value; // номер выделенной строчки

            Row row = gridData.DataRows[FL - 1];
            gridData.SelectedRows.Clear();
            gridData.SelectedRows.Add(row);
            // Выделение рассматриваемых строчек
            foreach (Xceed.Grid.DataRow row2 in gridData.DataRows)
            {
                if (row2.Index < FL - 1)
                    row2.ForeColor = Color.Gray;
                else
                    row2.ResetForeColor();
            }
        }

        private void CellDataRow_Click(object sender, System.EventArgs e)
        {
            DataCell dataCell = (DataCell)sender;
            // Sets the spinner to the row's 1-based number; its ValueChanged then redraws the
            // highlight.
            ctrlFirstLine.Value = ((Xceed.Grid.DataRow)dataCell.ParentRow).Index + 1;
        }

        private void dataCell_KeyDown(object sender, KeyEventArgs e)
        {
            // Pressing Enter on a cell acts like clicking it.
            if (e.KeyData == Keys.Return)
                CellDataRow_Click(sender, null);
        }

        private void rows2_Click(object sender, System.EventArgs e)
        {
            RowSelector rows = (RowSelector)sender;
            ctrlFirstLine.Value = ((Xceed.Grid.DataRow)rows.Row).Index + 1;
        }

        /// <summary>
        /// Raised when a cell is double-clicked, so a host can react to the chosen first line.
        /// </summary>
        public delegate void FirstLineDoubleClickHandler();
        private FirstLineDoubleClickHandler m_FirstLineDoubleClickEvent;
        public event FirstLineDoubleClickHandler FirstLineDoubleClickEvent
        {
            add { m_FirstLineDoubleClickEvent += value; }
            remove { m_FirstLineDoubleClickEvent -= value; }
        }
        private void rows_DoubleClick(object sender, System.EventArgs e)
        {
            Control parent = Parent;
            if (m_FirstLineDoubleClickEvent != null)
                m_FirstLineDoubleClickEvent();
        }

        //
        // CSV
        //

        private void CsvPropertyButtonClick(object sender, System.EventArgs e)
        {
            try
            {
                csvPropForm.Init(this);
                // Keeps the dialog's start line within the spinner's current range.
                csvPropForm.StartWithLineMax = (int)ctrlFirstLine.Maximum;
                csvPropForm.DataLoad(ref mSett.CsvProperty, m_FileName);
                // Save must run before Apply, because Apply reads StartWithLineNumber from the
                // saved settings.
                if (csvPropForm.ShowDialog() == DialogResult.OK)
                {
                    Save();
                    Apply();
                }
            }
            catch (Exception ex)
            {
                log.Warn("CsvUserControl" + ex);
                throw ex;
            }
        }
       
        private void LoadCSVClick(object sender, System.EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Title = "Файл настроек";
                dialog.Filter = "Xml|*.xml";
            }
        }

        /// <summary>
        /// Needs StepAssembly to be set; it calls Next_ForChoosedSourceBatch before moving the
        /// spinner to the CSV start line.
        /// </summary>
        public void Apply()
        {
            StepAssembly.Next_ForChoosedSourceBatch();

            ctrlFirstLine.Value = mSett.CsvProperty.StartWithLineNumber;
        }

        /// <summary>
        /// Сохранить результаты работы
        /// </summary>
        public void Save()
        {
            // Copies the dialog's values back into the settings' CsvProperty by reference.
            csvPropForm.DataSave(ref mSett.CsvProperty);
        }


        #endregion
    }
}
