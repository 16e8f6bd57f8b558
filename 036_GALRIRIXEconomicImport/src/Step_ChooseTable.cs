/*
 * Shows a preview of one table or sheet from an import source and lets the user pick the line the
 * import starts from, or, for CSV-type sources, opens a dialog for encoding and layout settings.
 * DataLoad reads the saved settings into the controls. The preview is filled on a worker thread
 * through static fields. Clicks on grid cells and row selectors move the FirstLine counter, which
 * greys the rows above it. DataSave writes the chosen sheet, the start line and the column names
 * back into the settings.
 */
using System;
using System.Windows.Forms;
using System.Data;
using Xceed.Grid;
using System.Reflection;
namespace GALRIRIX.Economic.Import
{
	public class Step_ChooseTable : UserControl, CsvUserControl.IApply
	{
		static private readonly log4net.ILog _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
		private CsvUserControl.CSVPropertyForm m_csvPropertyForm = new CsvUserControl.CSVPropertyForm();

		private SettingsBase m_Settings;
		private string m_sFileName;
		private IStepAssembly m_StepAssembly;
		private int m_iItemCount;
		private System.Windows.Forms.Button btnCsvLoad;
		private Panel CsvPanel;
		private LinkLabel btnCsvPropertys;
		private Label lTableName;
		private ComboBox cboxTableNames;
		private Panel pnlFirstLine;
		private System.Windows.Forms.NumericUpDown FirstLine;
		private System.Windows.Forms.Label lFirstLine;
		public System.Windows.Forms.Panel pnl;

		public IStepAssembly StepAssembly
		{
			get { return m_StepAssembly; }
			set { m_StepAssembly = value; }
		}
		private System.Windows.Forms.Label lGrid;
		private GroupByRow groupByRow1;
		private ColumnManagerRow columnManagerRow1;
		private Xceed.Grid.DataRow dataRow1;
		private GridControl gridData;
		private System.ComponentModel.IContainer components = null;
		ISourceBatch m_SourceBatch = null;
		private bool m_bChoosingFirstLineEnabled = false;
		/// <summary>
		/// These static fields carry work between FillDataTableFragment and its worker thread, so
		/// every instance of the control shares them.
		/// </summary>
		private static bool m_bRunning = false;
		private static ISource m_source;
		private static DataTable m_table;
		private static System.Exception m_error;
		private static int m_iMaxRowInTable;
		/// <summary>
		/// The preview holds at most this many rows plus one, because the worker stops only after
		/// the count goes past this limit.
		/// </summary>
		public const int MaxRowInTable = 50;
		public delegate void FirstLineDoubleClickHandler();
		public event FirstLineDoubleClickHandler FirstLineDoubleClickEvent;
		/// <summary>
		/// Bound to each data cell's DoubleClick in Load_gridData; it raises the event without
		/// arguments.
		/// </summary>
		private void OnFirstLineDoubleClick(Object sender, EventArgs e)
		{
			if (FirstLineDoubleClickEvent != null)
				FirstLineDoubleClickEvent();
		}
		public Step_ChooseTable()
		{
			InitializeComponent();
		}
		/// <summary>
		/// SourceStreamChanged runs before the sheet list loads, so Load_gridData already knows
		/// whether to hook the click handlers when the first preview is built.
		/// </summary>
		public void DataLoad(ISourceBatch source_batch, SettingsBase settings)
		{
			m_Settings = settings;
			m_SourceBatch = source_batch;
			m_iItemCount = source_batch.GetSource(0).Count;
			SourceStreamChanged();
			Load_cboxTableNames(settings.start_page);
			// Set after the preview, because the preview handler resets Value to 1 and Maximum to
			// the preview row count. Settings keep a zero-based line and the control shows it
			// one-based, so first_line 4 shows as 5, clamped to Maximum.
			FirstLine.Value = Math.Min(settings.first_line + 1, FirstLine.Maximum);
			bool bfile =
				settings.type == SourceType.CSV ||
				settings.type == SourceType.OpenOfficeScv ||
				settings.type == SourceType.CSV_AO;
			// For file sources this overrides the panel visibility that SourceStreamChanged set,
			// and shows the CSV settings panel instead of the sheet picker.
			pnlFirstLine.Visible = !bfile;
			lTableName.Visible = !bfile;
			cboxTableNames.Visible = !bfile;
			CsvPanel.Visible = bfile;
			if(bfile)
			m_sFileName = settings.file_name;

		}
		public void DataSave(SettingsBase settings)
		{
			settings.first_line = (int)FirstLine.Value - 1;
			if (settings.start_page != cboxTableNames.SelectedIndex)
			{
				// A different sheet makes the saved column formats stale, so they are dropped
				// before the names are rebuilt.
				settings.columns.Clear();
			}
			settings.start_page = cboxTableNames.SelectedIndex;
			ISource source = m_SourceBatch.GetSource(cboxTableNames.SelectedIndex);
			ISourceRow headerRow = null;
			if (m_SourceBatch.WantChooseFirstLine)
			{
				// Walks to the row just above the first imported one. For example, first_line 3
				// gives two extra MoveNext calls, leaving the enumerator on row index 2. For
				// first_line 0 or 1 it stays on row 0.
				System.Collections.IEnumerator re = source.GetRows().GetEnumerator();
				re.MoveNext();
				for (int line_number = 0; line_number < settings.first_line - 1; line_number++)
				{
					re.MoveNext();
				}
				headerRow = (ISourceRow)re.Current;
			}
			// When the column count matches, the existing format objects are kept by position and
			// only their names are rewritten.
			if (settings.columns.Count != ((System.Collections.IList)source.GetColumnNames()).Count)
			{
				settings.columns = new System.Collections.ArrayList();
			}
			int i = 0;
			foreach (string column_name in source.GetColumnNames())
			{
				ColumnFormatBase column;
				if (i < settings.columns.Count)
				{
					column = (ColumnFormatBase)settings.columns[i];
				}
				else
				{
					column = settings.CreateColumn();
					settings.columns.Add(column);
				}
				// A null column name falls back to the header row's cell. headerRow is set only
				// when the batch asks for a first line.
				column.Name = column_name != null ? column_name : headerRow.GetColumnValue(i);
				i++;
			}
		}
		void SourceStreamChanged()
		{
			lTableName.Text = m_SourceBatch.SourceTitle;
			ChoosingFirstLineEnabled = m_SourceBatch.WantChooseFirstLine;
		}

		/// <summary>
		/// The combo box is laid out around the first-line panel. With the designer values (panel
		/// at X 338, width 255), it is 278 wide when enabled and 505 wide when disabled.
		/// </summary>
		private bool ChoosingFirstLineEnabled
		{
			set
			{
				m_bChoosingFirstLineEnabled = value;
				if (m_bChoosingFirstLineEnabled)
				{
					pnlFirstLine.Visible = true;
					cboxTableNames.Location = new System.Drawing.Point(60, 12);
					cboxTableNames.Size = new System.Drawing.Size(pnlFirstLine.Location.X - 60, 21);
					lGrid.Text = "Предварительный просмотр данных; нажмите мышкой на строке, с которой следует начать импорт";
				}
				else
				{
					pnlFirstLine.Visible = false;
					cboxTableNames.Location = new System.Drawing.Point(88, 12);
					cboxTableNames.Size = new System.Drawing.Size(pnlFirstLine.Location.X + pnlFirstLine.Width - 88, 21);
					lGrid.Text = "Предварительный просмотр данных";
				}
			}
			get { return m_bChoosingFirstLineEnabled; }
		}

		public void Close()
		{
			//закрываем соединения
			if (m_SourceBatch != null)
			{
				m_SourceBatch.Dispose();
			}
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
			if (m_SourceBatch != null)
			{
				m_SourceBatch.Dispose();
			}
			base.Dispose(disposing);
			//очистка контрола от загруженного контроллера
			m_csvPropertyForm = null;
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnCsvPropertys = new System.Windows.Forms.LinkLabel();
			this.CsvPanel = new System.Windows.Forms.Panel();
			this.btnCsvLoad = new System.Windows.Forms.Button();
			this.cboxTableNames = new System.Windows.Forms.ComboBox();
			this.lGrid = new System.Windows.Forms.Label();
			this.lFirstLine = new System.Windows.Forms.Label();
			this.FirstLine = new System.Windows.Forms.NumericUpDown();
			this.pnl = new System.Windows.Forms.Panel();
			this.pnlFirstLine = new System.Windows.Forms.Panel();
			this.lTableName = new System.Windows.Forms.Label();
			this.gridData = new Xceed.Grid.GridControl();
			this.dataRow1 = new Xceed.Grid.DataRow();
			this.groupByRow1 = new Xceed.Grid.GroupByRow();
			this.columnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
			((System.ComponentModel.ISupportInitialize)(this.FirstLine)).BeginInit();
			this.pnl.SuspendLayout();
			this.pnlFirstLine.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridData)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).BeginInit();
			this.SuspendLayout();
			// 
			// cboxTableNames
			// 
			this.cboxTableNames.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.cboxTableNames.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboxTableNames.Location = new System.Drawing.Point(88, 12);
			this.cboxTableNames.MaxDropDownItems = 15;
			this.cboxTableNames.Name = "cboxTableNames";
			this.cboxTableNames.Size = new System.Drawing.Size(62, 21);
			this.cboxTableNames.TabIndex = 1;
			this.cboxTableNames.SelectedIndexChanged += new System.EventHandler(this.Load_cboxTableNames);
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
			this.lFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lFirstLine.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lFirstLine.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.lFirstLine.Location = new System.Drawing.Point(6, 16);
			this.lFirstLine.Name = "lFirstLine";
			this.lFirstLine.Size = new System.Drawing.Size(172, 13);
			this.lFirstLine.TabIndex = 0;
			this.lFirstLine.Text = "Начинать импорт со строки:";
			// 
			// FirstLine
			// 
			this.FirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.FirstLine.Location = new System.Drawing.Point(186, 12);
			this.FirstLine.Maximum = new System.Decimal(new int[] {
            1000000000,
            0,
            0,
            0});
			this.FirstLine.Minimum = new System.Decimal(new int[] {
            1,
            0,
            0,
            0});
			this.FirstLine.Name = "ctrlFirstLine";
			this.FirstLine.Size = new System.Drawing.Size(60, 20);
			this.FirstLine.TabIndex = 1;
			this.FirstLine.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.FirstLine.Value = new System.Decimal(new int[] {
            1,
            0,
            0,
            0});
			this.FirstLine.ValueChanged += new System.EventHandler(this.FirstLine_ValueChanged);
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.pnl.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.cboxTableNames,
            this.pnlFirstLine,
            this.lTableName,
            this.gridData,
            this.lGrid,
            this.CsvPanel});
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 420);
			this.pnl.TabIndex = 0;
			// 
			// pnlFirstLine
			// 
			this.pnlFirstLine.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pnlFirstLine.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.FirstLine,
            this.lFirstLine});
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

			this.btnCsvLoad.Location = new System.Drawing.Point(0, 0);
			this.btnCsvLoad.Name = "CsvProperty";
			this.btnCsvLoad.Size = new System.Drawing.Size(300, 23);
			this.btnCsvLoad.TabIndex = 10;
			this.btnCsvLoad.Text = "Настройка параметров кодировки и разметки";
			this.btnCsvLoad.UseVisualStyleBackColor = true;
			this.btnCsvLoad.Click += new System.EventHandler(this.buttonShowCSVPropertyForm_Click);

			this.btnCsvPropertys.Location = new System.Drawing.Point(btnCsvLoad.Width + 5, 3);
			this.btnCsvPropertys.Name = "CsvLoad";
			this.btnCsvPropertys.TabIndex = 10;
			this.btnCsvPropertys.Size = new System.Drawing.Size(400, 20);
			this.btnCsvPropertys.Text = "Загрузить настройки из файла";
			this.btnCsvPropertys.Visible = false;
			this.btnCsvPropertys.Click += new System.EventHandler(this.buttonLoad_Click);

			this.CsvPanel.Location = new System.Drawing.Point(16, 15);
			this.CsvPanel.Name = "CsvPanel";
			this.CsvPanel.Size = new System.Drawing.Size(500, 100);
			this.CsvPanel.TabIndex = 10;
			this.CsvPanel.Controls.Add(this.btnCsvLoad);
			this.CsvPanel.Controls.Add(this.btnCsvPropertys);

			// 
			// gridData
			// 
			this.gridData.AllowCellNavigation = true;
			this.gridData.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.gridData.DataRowTemplate = this.dataRow1;
			this.gridData.FixedHeaderRows.Add(this.groupByRow1);
			this.gridData.FixedHeaderRows.Add(this.columnManagerRow1);
			this.gridData.Location = new System.Drawing.Point(16, 64);
			this.gridData.Name = "gridData";
			this.gridData.Size = new System.Drawing.Size(568, 344);
			this.gridData.SynchronizeDetailGrids = false;
			this.gridData.TabIndex = 4;
			// 
			// dataRow1
			// 
			this.dataRow1.AutoHeightMode = Xceed.Grid.AutoHeightMode.WordWrapWithFixedColumnWidth;
			this.dataRow1.CanBeCurrent = false;
			// 
			// groupByRow1
			// 
			this.groupByRow1.AllowGroupingModification = false;
			this.groupByRow1.AllowSort = false;
			this.groupByRow1.RowSelector.AllowDrop = false;
			this.groupByRow1.Visible = false;
			this.groupByRow1.VisibleWhenCollapsed = false;
			// 
			// columnManagerRow1
			// 
			this.columnManagerRow1.AllowSort = false;
			// 
			// Step_ChooseTable
			// 
			this.Controls.Add(this.pnl);
			this.Name = "Step_ChooseTable";
			this.Size = new System.Drawing.Size(600, 420);
			((System.ComponentModel.ISupportInitialize)(this.FirstLine)).EndInit();
			this.pnl.ResumeLayout(false);
			this.pnlFirstLine.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridData)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// Items.Clear resets SelectedIndex to -1, so setting default_index raises
		/// SelectedIndexChanged, which builds the preview in the handler overload below.
		/// </summary>
		private void Load_cboxTableNames(int default_index)
		{
			try
			{
				cboxTableNames.Items.Clear();
				foreach (string table_name in m_SourceBatch.GetSourceNames())
				{
					cboxTableNames.Items.Add(table_name);
				}
				if (cboxTableNames.Items.Count > 0)
				{
					cboxTableNames.SelectedIndex = default_index;
				}
			}
			catch (System.Exception e)
			{
				_logger.Warn("Error : Load_cboxTableNames", e);
				throw e;
			}

		}
		/// <summary>
		/// GridControl.Clear also removes the row template and the header rows, so they are
		/// attached again before new data is bound.
		/// </summary>
		private void ResetGrid()
		{
			gridData.Clear();
			gridData.DataRowTemplate = dataRow1;
			gridData.FixedHeaderRows.Add(groupByRow1);
			gridData.FixedHeaderRows.Add(columnManagerRow1);
		}
		public static void FillDataTableFragment(ISource source, System.Data.DataTable table, int MaxRowInTable)
		{
			// Runs the fill on a worker thread while this thread sleeps in 10 ms steps and pumps
			// messages, so the UI stays responsive, but the call does not return until the worker
			// clears m_bRunning. The source and table pass through static fields, so only one fill
			// can be in flight at a time.
			// A fill started earlier (reached again through DoEvents) is allowed to finish first.
			while (m_bRunning)
			{
				System.Threading.Thread.Sleep(10);
				System.Windows.Forms.Application.DoEvents();
			}
			m_error = null;
			m_bRunning = true;
			m_source = source;
			m_table = table;
			m_iMaxRowInTable = MaxRowInTable;
			System.Threading.Thread thread = new System.Threading.Thread(FillDataTableFragment_Threaded);
			thread.Start();
			while (m_bRunning)
			{
				System.Threading.Thread.Sleep(10);
				System.Windows.Forms.Application.DoEvents();
			}
			m_source = null;
			m_table = null;
			System.Exception error = m_error;
			m_error = null;
			if (error != null)
				throw error;
		}
		/// <summary>
		/// Runs on the worker thread and always clears m_bRunning in finally, which releases the
		/// waiting loop in FillDataTableFragment. Columns are added first, so column_count bounds
		/// the per-row copy.
		/// </summary>
		public static void FillDataTableFragment_Threaded()
		{
			try
			{
				int column_count = 0;
				//создаем колонки
				foreach (string column_name in m_source.GetColumnNames())
				{
					m_table.Columns.Add(column_name);
					column_count++;
				}
				//заполняем данные
				foreach (ISourceRow row_in in m_source.GetRows())
				{
					System.Data.DataRow row_out = m_table.NewRow();
					for (int i = 0; i < column_count; i++)
					{
						row_out[i] = row_in.GetColumnValue(i);
					}
					m_table.Rows.Add(row_out);
					if ((m_iMaxRowInTable != -1) && (m_table.Rows.Count > m_iMaxRowInTable))
					{
						//достаточно для предварительного просмотра
						break;
					}
				}
			}
			catch (System.Data.DuplicateNameException duplicateNameException) // Expected: m_table.Columns.Add
			{
				_logger.Error(duplicateNameException);
				MessageBox.Show("Заголовки колонок в таблице дублируются!\n", "Не корректные данные", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			catch (System.Exception exception)
			{
				// Any other failure is stored and rethrown on the calling thread by
				// FillDataTableFragment.
				m_error = exception;
			}
			finally
			{
                m_bRunning = false;
			}
		}
		public static void FillDataTableForPreview(ISource source, System.Data.DataTable table)
		{
			FillDataTableFragment(source, table, MaxRowInTable);
		}
		private void Load_cboxTableNames(object Sender, System.EventArgs e)
		{
			int selected_index = cboxTableNames.SelectedIndex;
			ISource source = m_SourceBatch.GetSource(cboxTableNames.SelectedIndex);
			System.Data.DataTable table = new System.Data.DataTable(cboxTableNames.SelectedItem.ToString());
			FillDataTableForPreview(source, table);
			// Another sheet picked while this preview loaded has already shown its own preview.
			if (selected_index != cboxTableNames.SelectedIndex)
				return;
			// With fewer than 50 source rows the label omits the "first 50 of N" count. For
			// example, a source of 200 rows reads "first 50 of 200".
			lGrid.Text = MaxRowInTable > source.Count ?
					string.Format("Предварительный просмотр") :
					string.Format("Предварительный просмотр (первые {0} из {1})", MaxRowInTable, source.Count);
			gridData.BeginInit();
			ResetGrid();
			gridData.DataSource = Utils.CreateDataView(table);
			Load_gridData();
			gridData.EndInit();
			if (table.Rows.Count == 0)
			{
				FirstLine.Enabled = false;
			}
			else
			{
				FirstLine.Enabled = true;
				// Keeps FirstLine inside the preview, so FirstLine_ValueChanged can always index
				// DataRows with Value minus one.
				FirstLine.Maximum = table.Rows.Count;
				FirstLine.Value = 1;
				FirstLine_ValueChanged(null, null);
			}
		}
		/// <summary>
		/// Handlers go on the row template, so every data row the grid creates from it inherits
		/// them. Nothing is hooked when the first line can't be chosen.
		/// </summary>
		private void Load_gridData()
		{
			if (ChoosingFirstLineEnabled)
			{
				gridData.DataRowTemplate.RowSelector.Click += new EventHandler(dataRowSelector_Click);
				foreach (DataCell cell in gridData.DataRowTemplate.Cells)
				{
					cell.Click += new EventHandler(dataCell_Click);
					cell.KeyDown += new System.Windows.Forms.KeyEventHandler(dataCell_KeyDown);
					cell.DoubleClick += new EventHandler(OnFirstLineDoubleClick);
				}
			}
		}
		/// <summary>
		/// Установка курсора на выбраную запись
		/// </summary>
		private void FirstLine_ValueChanged(object sender, System.EventArgs e)
		{
			// Value 3 selects row index 2 and greys rows 0 and 1, the lines the import will skip.
			int current_index = (int)FirstLine.Value;
			Xceed.Grid.Row current_row = gridData.DataRows[current_index - 1];
			gridData.SelectedRows.Clear();
			gridData.SelectedRows.Add(current_row);
			foreach (Xceed.Grid.DataRow row in gridData.DataRows)
			{
				if (row.Index < current_index - 1)
				{
                    row.ForeColor = System.Drawing.Color.Gray;
				}
				else
				{
					row.ResetForeColor();
				}
			}
		}
		/// <summary>
		/// Обработка нажатия на ячейку данных
		/// </summary>
		private void dataCell_Click(object sender, System.EventArgs e)
		{
			DataCell cell = (DataCell)sender;
			// Row index is zero-based and FirstLine is one-based, hence the plus one. The change
			// then runs FirstLine_ValueChanged.
			FirstLine.Value = ((Xceed.Grid.DataRow)cell.ParentRow).Index + 1;
		}
		/// <summary>
		/// Изменение выделенной строки грида при нажатии на Enter
		/// </summary>
		private void dataCell_KeyDown(Object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyData == System.Windows.Forms.Keys.Enter) dataCell_Click(sender, null);
		}
		/// <summary>
		/// Обработка нажатия на разделитель строки
		/// </summary>
		private void dataRowSelector_Click(object sender, System.EventArgs e)
		{
			RowSelector selector = (RowSelector)sender;
			FirstLine.Value = ((Xceed.Grid.DataRow)selector.Row).Index + 1;
		}


		#region Реализация интерфейса IApply

		private void buttonLoad_Click(object sender, System.EventArgs e)
		{
			using (System.Windows.Forms.OpenFileDialog openDialog = new System.Windows.Forms.OpenFileDialog())
			{
				openDialog.Title = "Файл настроек";
				openDialog.Filter = "Xml|*.xml";
			}
		}

		/// <summary>
		/// The dialog is capped at the preview's row count and edits m_Settings.CsvProperty by
		/// reference. Only OK saves the form's values back and applies them.
		/// </summary>
		private void buttonShowCSVPropertyForm_Click(object sender, System.EventArgs e)
		{
			try
			{
				m_csvPropertyForm.Init(this);
				m_csvPropertyForm.StartWithLineMax = (int)FirstLine.Maximum;
				m_csvPropertyForm.DataLoad(ref m_Settings.CsvProperty, m_sFileName);
				if (m_csvPropertyForm.ShowDialog() == DialogResult.OK)
				{
					Save();
					Apply();
				}
			}
			catch (Exception ex)
			{
				_logger.Warn("CsvUserControl" + ex);
				throw ex;
			}

		}

		public void Apply()
		{
			// хак дабы закрыть шаг назад
			m_StepAssembly.Next_ForChoosedSourceBatch();
			// NumericUpDown throws if the value lies outside Minimum to Maximum, so
			// StartWithLineNumber must fall within the current preview.
			FirstLine.Value = m_Settings.CsvProperty.StartWithLineNumber;
		}
		public void Save()
		{
			m_csvPropertyForm.DataSave(ref m_Settings.CsvProperty);
		}

		#endregion
	}
}
