/*
 * A wizard step control for setting the parsers ("formats") that each column of an import source
 * is read with. DataLoad must be called first: it stores the source and settings, fills the
 * preview grid from the source, then builds the format grid with one row per settings column. Row
 * i of the format grid and column i of the preview grid stand for the same settings column, and
 * selecting either one selects the other. A double-click, Enter or right-click on either grid
 * opens a context menu of predefined parsers, and picking an item adds or removes that parser on
 * the settings column and refreshes its format cell.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

using log4net;
using OBVEVO.Common;
using OBVEVO.Common.CS;
using Xceed.Grid;
using Xceed.Grid.Collections;
using Xceed.Utils.Collections;
namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Базовый класс для шагов настройки форматов колонок.
	/// В конструкторе вызывается InitializeComponent() и проверяется наличие нижней панели.
	/// </summary>
	public class Step_FormatForColumnsBase : UserControl {
		#region Данные компонента
		/// <summary>
		/// Shared logger for all instances; used when saving the settings to a file fails.
		/// </summary>
		private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Stays null unless something assigns it, so Dispose only disposes it when it is set.
		/// </summary>
		private Container components = null;
		public System.Windows.Forms.Panel pnl;

		// grid
		private DataTable dtFormat = new DataTable("TableFormat");

		// Табличный предварительный просмотр данных
		protected CheckBox check_NP_must_have_MiddleName;
		protected CheckBox check_NP_must_have_FirstName;
		protected CheckBox check_NP_must_have_LastName;
		/// <summary>
		/// Replaced on each FillGridPreview; FillTableFormat compares its column count with the
		/// settings column count.
		/// </summary>
		private DataTable dtTablePreview = new DataTable("TablePreview");
		protected CheckBox check_NP_ParseByTypeColumn;
		private GroupBox gboxNaturalPerson_Checker;
		private Label lTablePreview;
		private GroupByRow groupByRowFormat;
		private ColumnManagerRow columnManagerRowFormat;
		private Xceed.Grid.DataRow dataRowTemplateFormat;
		/// <summary>
		/// Таблица форматов колонок
		/// </summary>
		protected Xceed.Grid.GridControl gridFormat;
		private GroupByRow groupByRowPreview;
		private ColumnManagerRow columnManagerRowPreview;
		private Xceed.Grid.DataRow dataRowTemplatePreview;
		private GridControl gridPreview;
		/// <summary>
		/// Both are set only by DataLoad, and every fill, selection and menu method reads them, so
		/// none of them may run before DataLoad.
		/// </summary>
		protected ISource m_Source;
		protected SettingsBase m_Settings;

		protected IStepAssembly StepAssembly {
			// Resolves through the panel's parent, not this control, so it is null whenever pnl
			// sits in a container that is not an IStepAssembly.
			get { return pnl.Parent as IStepAssembly; }
		}

		#endregion

		#region Windows Form Designer generated code
		private LinkLabel lnkSaveSettings;
		private void InitializeComponent() {
			this.pnl = new System.Windows.Forms.Panel();
			this.gridFormat = new Xceed.Grid.GridControl();
			this.dataRowTemplateFormat = new Xceed.Grid.DataRow();
			this.groupByRowFormat = new Xceed.Grid.GroupByRow();
			this.columnManagerRowFormat = new Xceed.Grid.ColumnManagerRow();
			this.gridPreview = new Xceed.Grid.GridControl();
			this.dataRowTemplatePreview = new Xceed.Grid.DataRow();
			this.groupByRowPreview = new Xceed.Grid.GroupByRow();
			this.columnManagerRowPreview = new Xceed.Grid.ColumnManagerRow();
			this.lTablePreview = new System.Windows.Forms.Label();
			this.gboxNaturalPerson_Checker = new System.Windows.Forms.GroupBox();
			this.check_NP_must_have_MiddleName = new System.Windows.Forms.CheckBox();
			this.check_NP_must_have_FirstName = new System.Windows.Forms.CheckBox();
			this.check_NP_must_have_LastName = new System.Windows.Forms.CheckBox();
			this.check_NP_ParseByTypeColumn = new System.Windows.Forms.CheckBox();
			this.lnkSaveSettings = new System.Windows.Forms.LinkLabel();
			this.pnl.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.gridFormat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplateFormat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRowFormat)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridPreview)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplatePreview)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRowPreview)).BeginInit();
			this.gboxNaturalPerson_Checker.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnl
			// 
			this.pnl.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.pnl.Controls.Add(this.lnkSaveSettings);
			this.pnl.Controls.Add(this.gridFormat);
			this.pnl.Controls.Add(this.gridPreview);
			this.pnl.Controls.Add(this.lTablePreview);
			this.pnl.Controls.Add(this.gboxNaturalPerson_Checker);
			this.pnl.Location = new System.Drawing.Point(0, 0);
			this.pnl.Name = "pnl";
			this.pnl.Size = new System.Drawing.Size(600, 420);
			this.pnl.TabIndex = 0;
			this.pnl.Resize += new System.EventHandler(this.pnl_Resize);
			// 
			// gridFormat
			// 
			this.gridFormat.AllowCellNavigation = true;
			this.gridFormat.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.gridFormat.DataRowTemplate = this.dataRowTemplateFormat;
			this.gridFormat.FixedHeaderRows.Add(this.groupByRowFormat);
			this.gridFormat.FixedHeaderRows.Add(this.columnManagerRowFormat);
			this.gridFormat.HideSelection = false;
			this.gridFormat.Location = new System.Drawing.Point(16, 16);
			this.gridFormat.Name = "gridFormat";
			this.gridFormat.Size = new System.Drawing.Size(568, 139);
			this.gridFormat.TabIndex = 1;
			this.gridFormat.WordWrap = true;
			this.gridFormat.CurrentRowChanged += new System.EventHandler(this.gridFormat_CurrentRowChanged);
			// 
			// dataRowTemplateFormat
			// 
			this.dataRowTemplateFormat.AutoHeightMode = Xceed.Grid.AutoHeightMode.Automatic;
			this.dataRowTemplateFormat.FitHeightToEditors = false;
			// 
			// groupByRowFormat
			// 
			this.groupByRowFormat.AllowGroupingModification = false;
			this.groupByRowFormat.AllowSort = false;
			this.groupByRowFormat.Visible = false;
			this.groupByRowFormat.VisibleWhenCollapsed = false;
			// 
			// columnManagerRowFormat
			// 
			this.columnManagerRowFormat.AllowSort = false;
			// 
			// gridPreview
			// 
			this.gridPreview.AllowCellNavigation = true;
			this.gridPreview.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.gridPreview.DataRowTemplate = this.dataRowTemplatePreview;
			this.gridPreview.FixedHeaderRows.Add(this.groupByRowPreview);
			this.gridPreview.FixedHeaderRows.Add(this.columnManagerRowPreview);
			this.gridPreview.Location = new System.Drawing.Point(16, 188);
			this.gridPreview.Name = "gridPreview";
			this.gridPreview.Size = new System.Drawing.Size(568, 175);
			this.gridPreview.TabIndex = 3;
			this.gridPreview.WordWrap = true;
			this.gridPreview.CurrentColumnChanged += new System.EventHandler(this.gridPreview_CurrentColumnChanged);
			// 
			// dataRowTemplatePreview
			// 
			this.dataRowTemplatePreview.AllowCellNavigation = true;
			this.dataRowTemplatePreview.AutoHeightMode = Xceed.Grid.AutoHeightMode.Automatic;
			this.dataRowTemplatePreview.CanBeCurrent = true;
			this.dataRowTemplatePreview.CanBeSelected = false;
			// 
			// groupByRowPreview
			// 
			this.groupByRowPreview.AllowGroupingModification = false;
			this.groupByRowPreview.AllowSort = false;
			this.groupByRowPreview.Visible = false;
			// 
			// columnManagerRowPreview
			// 
			this.columnManagerRowPreview.AllowCellNavigation = true;
			this.columnManagerRowPreview.AllowSort = false;
			// 
			// lTablePreview
			// 
			this.lTablePreview.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lTablePreview.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lTablePreview.Location = new System.Drawing.Point(16, 172);
			this.lTablePreview.Name = "lTablePreview";
			this.lTablePreview.Size = new System.Drawing.Size(271, 16);
			this.lTablePreview.TabIndex = 2;
			this.lTablePreview.Text = "Предварительный просмотр (первые 50 из 200)";
			// 
			// gboxNaturalPerson_Checker
			// 
			this.gboxNaturalPerson_Checker.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_MiddleName);
			this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_FirstName);
			this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_must_have_LastName);
			this.gboxNaturalPerson_Checker.Controls.Add(this.check_NP_ParseByTypeColumn);
			this.gboxNaturalPerson_Checker.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.gboxNaturalPerson_Checker.Location = new System.Drawing.Point(16, 370);
			this.gboxNaturalPerson_Checker.Name = "gboxNaturalPerson_Checker";
			this.gboxNaturalPerson_Checker.Size = new System.Drawing.Size(568, 40);
			this.gboxNaturalPerson_Checker.TabIndex = 4;
			this.gboxNaturalPerson_Checker.TabStop = false;
			this.gboxNaturalPerson_Checker.Text = "Считать физическим лицом, если";
			// 
			// check_NP_must_have_MiddleName
			// 
			this.check_NP_must_have_MiddleName.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.check_NP_must_have_MiddleName.Checked = true;
			this.check_NP_must_have_MiddleName.CheckState = System.Windows.Forms.CheckState.Checked;
			this.check_NP_must_have_MiddleName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.check_NP_must_have_MiddleName.Location = new System.Drawing.Point(228, 12);
			this.check_NP_must_have_MiddleName.Name = "check_NP_must_have_MiddleName";
			this.check_NP_must_have_MiddleName.Size = new System.Drawing.Size(114, 24);
			this.check_NP_must_have_MiddleName.TabIndex = 2;
			this.check_NP_must_have_MiddleName.Text = "непустое отчество";
			// 
			// check_NP_must_have_FirstName
			// 
			this.check_NP_must_have_FirstName.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.check_NP_must_have_FirstName.Checked = true;
			this.check_NP_must_have_FirstName.CheckState = System.Windows.Forms.CheckState.Checked;
			this.check_NP_must_have_FirstName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.check_NP_must_have_FirstName.Location = new System.Drawing.Point(131, 12);
			this.check_NP_must_have_FirstName.Name = "check_NP_must_have_FirstName";
			this.check_NP_must_have_FirstName.Size = new System.Drawing.Size(89, 24);
			this.check_NP_must_have_FirstName.TabIndex = 1;
			this.check_NP_must_have_FirstName.Text = "непустое имя";
			// 
			// check_NP_must_have_LastName
			// 
			this.check_NP_must_have_LastName.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.check_NP_must_have_LastName.Checked = true;
			this.check_NP_must_have_LastName.CheckState = System.Windows.Forms.CheckState.Checked;
			this.check_NP_must_have_LastName.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.check_NP_must_have_LastName.Location = new System.Drawing.Point(8, 12);
			this.check_NP_must_have_LastName.Name = "check_NP_must_have_LastName";
			this.check_NP_must_have_LastName.Size = new System.Drawing.Size(115, 24);
			this.check_NP_must_have_LastName.TabIndex = 0;
			this.check_NP_must_have_LastName.Text = "непустая фамилия";
			// 
			// check_NP_ParseByTypeColumn
			// 
			this.check_NP_ParseByTypeColumn.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.check_NP_ParseByTypeColumn.Checked = true;
			this.check_NP_ParseByTypeColumn.CheckState = System.Windows.Forms.CheckState.Checked;
			this.check_NP_ParseByTypeColumn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.check_NP_ParseByTypeColumn.Location = new System.Drawing.Point(384, 12);
			this.check_NP_ParseByTypeColumn.Name = "check_NP_ParseByTypeColumn";
			this.check_NP_ParseByTypeColumn.Size = new System.Drawing.Size(168, 24);
			this.check_NP_ParseByTypeColumn.TabIndex = 3;
			this.check_NP_ParseByTypeColumn.Text = "по полю «Вид контрагента»";
			this.check_NP_ParseByTypeColumn.CheckedChanged += new System.EventHandler(this.check_NP_ParseByTypeColumn_CheckedChanged);
			// 
			// lnkSaveSettings
			// 
			this.lnkSaveSettings.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lnkSaveSettings.Location = new System.Drawing.Point(411, 157);
			this.lnkSaveSettings.Name = "lnkSaveSettings";
			this.lnkSaveSettings.Size = new System.Drawing.Size(180, 23);
			this.lnkSaveSettings.TabIndex = 7;
			this.lnkSaveSettings.TabStop = true;
			this.lnkSaveSettings.Text = "Сохранить параметры импорта...";
			this.lnkSaveSettings.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.SaveOptions_linkLabelLinkClicked);
			// 
			// Step_FormatForColumns
			// 
			this.AutoScroll = true;
			this.Controls.Add(this.pnl);
			this.Name = "Step_FormatForColumns";
			this.Size = new System.Drawing.Size(600, 420);
			this.pnl.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.gridFormat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplateFormat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRowFormat)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridPreview)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplatePreview)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRowPreview)).EndInit();
			this.gboxNaturalPerson_Checker.ResumeLayout(false);
			this.ResumeLayout(false);
		}
        #endregion

        /// <summary>
        /// Текст ячейки формата, если формат колонки не установлен
        /// </summary>
        private string strFormatNotSet = "<установить формат>";
        /// <summary>
        /// Префикс для парсера, определяющего формат "Пользовательского поля"
        /// </summary>
        private string strCustomFieldPrefix = "Польз.поле:";

        /// <summary>
        /// В конструкторе создает элементы формы и, если нижняя панель не нужна,
        /// удаляет ее, увеличивая высоту таблицы предварительного просмотра.
        /// </summary>
        public Step_FormatForColumnsBase() {
			// IsInitBottomPanel is virtual and is read during base construction, so an override
			// runs before the derived constructor body and must not rely on state that body sets.
			this.InitializeComponent();
			if (!this.IsInitBottomPanel) {
				this.pnl.Controls.Remove(this.gboxNaturalPerson_Checker);
				// The preview grid takes over the height of the removed group box, e.g. 175 + 40 =
				// 215 pixels with the designer sizes.
				this.gridPreview.Height += this.gboxNaturalPerson_Checker.Height;
			}
		}

		#region Virtual functions & Overrides
		/// <summary>
		/// Вернуть true, если необходимо создать нижнюю панель.
		/// В иерархии - базовая реализация возвращает false
		/// </summary>
		protected virtual bool IsInitBottomPanel {
			get { return false; }
		}
		/// <summary>
		/// Объект класса, производного от PredefinedBase.
		/// По умолчанию возвращается null
		/// </summary>
		public virtual PredefinedBase PredefinedIns {
			get { return null; }
		}
		/// <summary>
		/// Реакция на метод ISettingsForm.DataLoad()
		/// </summary>
		public void DataLoad(ISource source, SettingsBase settings) {
			m_Source = source;
			m_Settings = settings;

			// The limit is 50 rows: with 30 source rows the label has no counts, with 200 it reads
			// "first 50 of 200", and with exactly 50 it still shows "first 50 of 50" because the
			// test is strict.
			lTablePreview.Text = 50 > source.Count ? "Предварительный просмотр"
				: String.Format("Предварительный просмотр (первые {0} из {1})", 50, source.Count);
			m_Settings.FixParsers();
			this.refresh_UI_after_Settings_Loaded();

			// The preview must be filled before the format grid, since FillTableFormat adds rows
			// only when the settings have no more columns than the preview table.
			this.FillGridPreview();
			this.FillGridFormat();
			// Highlighting column 0 and shrinking the rows above first_line both need the preview
			// rows that FillGridPreview has just created.
			this.gridPreview_HighlightColumn(0);
			this.gridPreview_FixHeaderRowsHeight();
		}

		/// <summary>
		/// Для события MoveNextRequested прочитать состояние чекбокса
		/// check_NP_ParseByTypeColumn_CheckedChanged и записать его в настройки.
		/// В иерархии - базовая реализация ничего не делает.
		/// </summary>
		public virtual void DataSave(ref bool result) {
			// The base step has nothing to store, so it always reports success.
			result = true;
		}
		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#endregion

		#region Private functions

		/// <summary>
		/// Очистить таблицу Format и восстановить ее шаблон и заголовки
		/// </summary>
		private void ClearGridFormat() {
			// After Clear, the row template and both header rows are attached again so that the
			// rebound grid keeps the designer layout.
			this.gridFormat.Clear();
			this.gridFormat.DataRowTemplate = this.dataRowTemplateFormat;
			this.gridFormat.FixedHeaderRows.Add(this.groupByRowFormat);
			this.gridFormat.FixedHeaderRows.Add(this.columnManagerRowFormat);
		}

		private DataTable CreateTableFormat() {
			DataTable dt = new DataTable("TableFormat");
			// Column headers come from the source's word forms, so the name and format headers
			// follow the source's own wording.
			WordEnding s = m_Source.ColumnTitle;
			System.Data.DataColumn dataColumnNumber = new System.Data.DataColumn("№");
			System.Data.DataColumn dataColumnName = new System.Data.DataColumn(s.GetWordEnding(1));
			System.Data.DataColumn dataColumnFormat = new System.Data.DataColumn(string.Format("Формат {0}", s.GetWordEnding(2).ToLower()));
			System.Data.DataColumn dataColumnIsMandatory = new System.Data.DataColumn("Обязательное поле", typeof(bool));
			dt.Columns.AddRange(new System.Data.DataColumn[] { dataColumnNumber, dataColumnName, dataColumnFormat, dataColumnIsMandatory });
			this.FillTableFormat(dt);
			return dt;
		}

		private void FillTableFormat(DataTable dt) {
			int row = 1;

			// If the settings hold more columns than the preview table, no rows are added and the
			// format grid comes out empty.
			if (m_Settings.columns.Count <= dtTablePreview.Columns.Count) {
				foreach (ColumnFormatBase column in m_Settings.columns) {
					string buildParsers = column.BuildLineParserNames();
					// An empty parser list is shown as the placeholder text, which
					// SetFormatCellFont then styles differently.
					if (buildParsers == "")
						buildParsers = strFormatNotSet;
					System.Data.DataRow dr = dt.NewRow();
					dr[0] = row++;
					dr[1] = column.Name;
					dr[2] = buildParsers;
					dr[3] = column.IsMandatory;
					dt.Rows.Add(dr);
				}
			}
		}

		private void AttachGridFormatCellHandlers() {
			Xceed.Grid.Cell a;
			// Cells 0 to 2 (number, name, format) open format editing on double-click or Enter and
			// the context menu on right-click; cell 3 only toggles the mandatory flag.
			for (int i = 0; i < 3; i++) {
				Xceed.Grid.Cell cell = this.gridFormat.DataRowTemplate.Cells[i];
				a = cell;
				a.DoubleClick += new System.EventHandler(this.gridFormatCell_DoubleClick);
				a.KeyDown += new System.Windows.Forms.KeyEventHandler(this.gridFormatCell_KeyDown);
				a.MouseDown += new System.Windows.Forms.MouseEventHandler(this.gridFormatCell_MouseDown);
			}
			Xceed.Grid.Cell cellCheckBox = this.gridFormat.DataRowTemplate.Cells[3];
			a = cellCheckBox;
			a.Click += new System.EventHandler(this.mandatoryCell_Click);
			a.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mandatoryCell_KeyDown);
		}

		private void ResizeGridFormatColumns() {
			// Runs only once the four data columns exist and the grid is wider than 300. With a
			// width of 568, the format column gets 568 - 30 - 120 - 110 - 40 = 268.
			if (gridFormat.Width > 300 && gridFormat.Columns.Count == 4) {
				gridFormat.Columns[0].Width = 30;
				gridFormat.Columns[1].Width = 120;
				gridFormat.Columns[3].Width = 110;

				gridFormat.Columns[2].Width = gridFormat.Width - gridFormat.Columns[0].Width
					- gridFormat.Columns[1].Width - gridFormat.Columns[3].Width - 40;
			}
		}

		private void FillGridFormat() {
			dtFormat = this.CreateTableFormat();
			gridFormat.BeginInit();
			this.ClearGridFormat();
			gridFormat.DataSource = Utils.CreateDataView(dtFormat);
			this.ResizeGridFormatColumns();
			this.AttachGridFormatCellHandlers();
			gridFormat.EndInit();
			// Fonts are set per data row after EndInit, when the rows built from the bound table
			// exist.
			for (uint i = 0; i < gridFormat.DataRows.Count; i++) {
				Cell cell = gridFormat.DataRows[(int)i].Cells[2];
				this.SetFormatCellFont(cell);
			}
		}

		void SetFormatCellFont(Cell cell) {
			System.Drawing.FontStyle fontstyle;
			// The case-insensitive match with the placeholder marks an unset format: italic green
			// text. Any real parser list is bold in the default color.
			if (string.Compare(cell.Value.ToString(), strFormatNotSet, true) == 0) {
				fontstyle = System.Drawing.FontStyle.Italic;
				cell.ForeColor = Color.Green;
			}
			else {
				fontstyle = System.Drawing.FontStyle.Bold;
				cell.ResetForeColor();
			}
			cell.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, fontstyle,
				System.Drawing.GraphicsUnit.Point, 204);
		}

		private void ClearGridPreview() {
			this.gridPreview.Clear();
			this.gridPreview.DataRowTemplate = this.dataRowTemplatePreview;
			this.gridPreview.FixedHeaderRows.Add(this.groupByRowPreview);
			this.gridPreview.FixedHeaderRows.Add(this.columnManagerRowPreview);
		}



		private void gridPreview_FixHeaderRowsHeight() {
			// Loops from 0 up to first_line - 2. For first_line 3, rows 0 and 1 get the minimum
			// height.
			for (int i = 0; i < m_Settings.first_line - 1; i++) {
				this.gridPreview.DataRows[i].AutoHeightMode = AutoHeightMode.Minimum;
			}
		}

		// Показать флажок «по полю Вид контрагента», если такое поле есть в настройках
		private void refresh_UI_after_Settings_Loaded() {
			var KindItemFormat = m_Settings.FindColumnFormatByName("ВидКонтрагента");
			if (KindItemFormat == null) {
				// With no column of that name, the flag is cleared and hidden, and the three name
				// checkboxes keep their state.
				check_NP_ParseByTypeColumn.Checked = false;
				check_NP_ParseByTypeColumn.Visible = false;
			} else {
				check_NP_ParseByTypeColumn.Checked = true;
				check_NP_ParseByTypeColumn.Visible = true;
				// Set directly because the CheckedChanged handler does nothing while the flag is
				// hidden, and no event fires at all if the box was already checked.
				this.check_NP_must_have_FIO_Enabled = false;
			}
		}

		/// <summary>
		/// свойство просто, чтобы избежать повторения трех строк кода дважды
		/// </summary>
		private bool check_NP_must_have_FIO_Enabled {
			// Enables or disables the last, first and middle name checkboxes together; it has no
			// getter.
			set {
				this.check_NP_must_have_FirstName.Enabled = value;
				this.check_NP_must_have_LastName.Enabled = value;
				this.check_NP_must_have_MiddleName.Enabled = value;
			}
		}

		private void FillGridPreview() {
			dtTablePreview = new DataTable("TablePreview");
			// The preview table gets its data from the same routine the table-choice step uses, so
			// both steps show the source the same way.
			Step_ChooseTable.FillDataTableForPreview(m_Source, dtTablePreview);
			gridPreview.BeginInit();
			this.ClearGridPreview();
			gridPreview.DataSource = Utils.CreateDataView(dtTablePreview);
			this.AttachGridPreviewCellHandlers();
			gridPreview.EndInit();
		}

		private void AttachGridPreviewCellHandlers() {
			// Every preview cell opens format editing for its own column on double-click or Enter,
			// and the column's context menu on right-click.
			foreach (DataCell cell in gridPreview.DataRowTemplate.Cells) {
				cell.DoubleClick += new System.EventHandler(gridPreview_drv1_DoubleClick);
				cell.KeyDown += new KeyEventHandler(gridPreview_drv1_KeyDown);
				cell.MouseDown += new MouseEventHandler(gridPreview_drv1_MouseDown);
			}
		}

		protected void UpdateColumnAfterChanging(int icol) {
			// The settings column index, the format table row index and the format grid row index
			// are all the same value here.
			ColumnFormatBase column = (ColumnFormatBase)m_Settings.columns[icol];
			string str = column.BuildLineParserNames();
			if (str == "")
				str = strFormatNotSet;

			Cell cell;
			// замена жесткими кодами "пользовательского поля"
			if (column.ParsersAsString.IndexOf("G") >= 0) {
				string[] str1 = str.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
				int iPos = column.ParsersAsString.IndexOf("G");
				while (iPos > -1) {
					// Only the first entry goes without a leading line break, so each later custom
					// field starts on its own line of the word-wrapped cell.
					if (iPos == 0) {
						str1[iPos] = strCustomFieldPrefix + "\"" + str1[iPos].Replace("\r\n", string.Empty) + "\"";
					} else {
						str1[iPos] = "\r\n" + strCustomFieldPrefix + "\"" + str1[iPos].Replace("\r\n", string.Empty) + "\"";
					}
					iPos = column.ParsersAsString.IndexOf("G", iPos + 1);
				}
				// The entries are joined back with commas, then the trailing comma is cut off.
				dtFormat.Rows[icol][2] = string.Empty;
				foreach (var data in str1) {
					dtFormat.Rows[icol][2] += data + ",";
				}
				StringBuilder sb = new StringBuilder(dtFormat.Rows[icol][2].ToString());
				dtFormat.Rows[icol][2] = sb.Remove(sb.Length - 1, 1);
			} else {
				dtFormat.Rows[icol][2] = str;
			}
			// The grid cell is restyled by hand because the placeholder or bold look depends on
			// the new text.
			cell = gridFormat.DataRows[icol].Cells[2];
			SetFormatCellFont(cell);
		}

		private void ToggleMandatory(int icol) {
			ColumnFormatBase columnFormat = (ColumnFormatBase)m_Settings.columns[icol];
			// The new value is the inverse of what the table shows, and it is written to both the
			// settings column and the table so the two stay equal.
			columnFormat.IsMandatory = !(bool)dtFormat.Rows[icol][3];
			dtFormat.Rows[icol][3] = columnFormat.IsMandatory;

		}

		private void gridFormatCell_KeyDown(object sender, KeyEventArgs e) {
			if (e.KeyData == Keys.Return) {
				// Enter does the same as a double-click; the null event argument is never read.
				this.gridFormatCell_DoubleClick(sender, null);
			}
		}

		private void gridFormatCell_DoubleClick(object sender, EventArgs e) {
			DataCell cell = (DataCell)sender;
			// The row index of the clicked cell is the settings column index.
			EditFormatsForColumnNumber(((Xceed.Grid.DataRow)cell.ParentRow).Index);
		}

		private void mandatoryCell_KeyDown(object sender, KeyEventArgs e) {
			if (e.KeyData == Keys.Return) {
				this.mandatoryCell_Click(sender, null);
			}
		}

		private void mandatoryCell_Click(object sender, EventArgs e) {
			DataCell cell = (DataCell)sender;
			// Clicking any part of the mandatory cell toggles the flag for that row.
			ToggleMandatory(((Xceed.Grid.DataRow)cell.ParentRow).Index);
		}

		private void pnl_Resize(object sender, EventArgs e) {
			// Column widths are recomputed on every resize of the panel, so the format column
			// absorbs width changes.
			this.ResizeGridFormatColumns();
		}

		#endregion

		#region Grid1: control back step; update Grid2

		/// <summary>
		/// Подсветить колонку на предварительном просмотре,
		/// показать ее и сделать текущей
		/// </summary>
		/// <param name="icol">Номер колонки, подсвечиваемой на предварительном просмотре</param>
		protected void gridPreviewSelectColumn(int icol) {
			// Highlight, scroll and make current in that order; setting CurrentColumn raises
			// CurrentColumnChanged, which acts only while the preview grid has focus.
			this.gridPreview_HighlightColumn(icol);
			Xceed.Grid.Column col = this.gridPreview.Columns[icol];
			col.BringIntoView();
			this.gridPreview.CurrentColumn = col;
		}

		/// <summary>
		/// Подсветить ячейки колонки icol; строки до первой строки данных
		/// вывести серым цветом
		/// </summary>
		/// <param name="icol">Номер колонки, подсвечиваемой на предварительном просмотре</param>
		private void gridPreview_HighlightColumn(int icol) {
			foreach (Xceed.Grid.DataRow row in this.gridPreview.DataRows) {
				foreach (DataCell cell in row.Cells) {
					// Rows before first_line are not data, so they are only greyed and never
					// highlighted; data rows outside the chosen column get default colors back,
					// which clears the previous highlight.
					if (row.Index >= m_Settings.first_line) {
						if (cell.ParentColumn.Index == icol) {
							cell.BackColor = SystemColors.Highlight;
							cell.ForeColor = SystemColors.HighlightText;
							continue;
						}
						cell.ResetBackColor();
						cell.ResetForeColor();
					} else {
						cell.ForeColor = Color.Gray;
					}
				}
			}
		}

		protected void gridFormatSelectRow(int index) {
			// An out-of-range index is ignored, e.g. when the format table was left empty.
			if (this.gridFormat.DataRows.Count > index) {
				// Clearing first keeps exactly one format row selected.
				this.gridFormat.SelectedRows.Clear();
				Xceed.Grid.DataRow row = this.gridFormat.DataRows[index];
				row.IsSelected = true;
				this.gridFormat.CurrentRow = row;
				row.BringIntoView();
			}
		}

		private void check_NP_ParseByTypeColumn_CheckedChanged(object sender, EventArgs e) {
			// While the flag is hidden this does nothing; when shown, a checked flag disables the
			// name checkboxes and an unchecked one enables them.
			if (check_NP_ParseByTypeColumn.Visible) {
				this.check_NP_must_have_FIO_Enabled = !check_NP_ParseByTypeColumn.Checked;
			}
		}

		private void gridPreview_CurrentColumnChanged(object sender, EventArgs e) {
			Xceed.Grid.Column cc = ((GridControl)sender).CurrentColumn;
			// Only a change made by the user in the focused preview grid is passed on, so
			// selecting from code in one grid does not bounce back from the other.
			if (gridPreview.Focused && (cc != null)) {
				this.gridFormatSelectRow(cc.Index);
				this.gridPreviewSelectColumn(cc.Index);
			}
		}

		private void gridFormat_CurrentRowChanged(object sender, EventArgs e) {
			Xceed.Grid.DataRow cr = (Xceed.Grid.DataRow)((GridControl)sender).CurrentRow;
			// The same focus check as on the preview side; the format row index selects the
			// matching preview column.
			if (gridFormat.Focused && (cr != null)) {
				this.gridPreviewSelectColumn(cr.Index);
			}
		}
		#endregion //#region Grid1: control back step; update Grid2

		#region Grid2: context menu for Grid2

		/// <summary>
		/// Открытие контекстного меню при нажатии правой кнопки мыши 
		/// на ячейке предварительного просмотра.
		/// </summary>
		private void gridPreview_drv1_MouseDown(object sender, MouseEventArgs e) {
			if (e.Button == MouseButtons.Right) {
				Point point = new Point(e.X, e.Y);
				Xceed.Grid.Cell cell = (Xceed.Grid.Cell)sender;
				// Mouse coordinates are relative to the cell, so they are shifted by the cell
				// bounds: a click at (5, 3) in a cell at (100, 40) gives (105, 43).
				point.Offset(cell.Bounds.X, cell.Bounds.Y);
				RunContextMenuForColumnNumber(gridPreview, cell.ParentColumn.Index, point);
			}
		}

		/// <summary>
		/// Редактирование форматов при двойном щелчке по ячейке предварительного просмотра.
		/// </summary>
		private void gridPreview_drv1_DoubleClick(object sender, EventArgs e) {
			DataCell cell = (DataCell)sender;
			// The column of the clicked cell selects the settings column, whichever row is
			// clicked.
			EditFormatsForColumnNumber(cell.ParentColumn.Index);
		}
		/// <summary>
		/// Редактирование форматов при нажатии клавиши Enter 
		/// на ячейке предварительного просмотра.
		/// </summary>
		private void gridPreview_drv1_KeyDown(object sender, KeyEventArgs e) {
			if (e.KeyData == Keys.Return) {
				// Enter opens the same editing as a double-click.
				this.gridPreview_drv1_DoubleClick(sender, null);
			}
		}
		#endregion //#region Grid2: context menu for Grid2

		#region Grid1: context menu for Grid1

		/// <summary>
		/// Открытие контекстного меню при нажатии правой кнопки мыши 
		/// на ячейке таблицы форматов.
		/// </summary>
		private void gridFormatCell_MouseDown(object sender, MouseEventArgs e) {
			if (e.Button == MouseButtons.Right) {
				Point point = new Point(e.X, e.Y);
				Xceed.Grid.Cell cell = (Xceed.Grid.Cell)sender;
				point.Offset(cell.Bounds.X, cell.Bounds.Y);
				// In the format grid the row index, not the column index, selects the settings
				// column.
				RunContextMenuForColumnNumber(gridFormat, ((Xceed.Grid.DataRow)cell.ParentRow).Index, point);
			}
		}
		#endregion //#region Grid1: context menu for Grid1

		protected virtual void EditFormatsForColumnNumber(int icol) {
			// The base class opens the parser menu; derived steps may open something else.
			RunContextMenuForColumnNumber(icol);
		}

		/// <summary>
		/// Открытие контекстного меню для колонки в позиции курсора мыши.
		/// </summary>
		/// <param name="icol"></param>
		protected void RunContextMenuForColumnNumber(int icol) {
			// Keyboard triggers have no click point, so the current cursor position is converted
			// into format grid coordinates and the menu opens there.
			Point cp = new Point(Control.MousePosition.X, Control.MousePosition.Y);
			cp = gridFormat.PointToClient(cp);
			RunContextMenuForColumnNumber(gridFormat, icol, cp);
		}

		/// <summary>
		/// Открытие контекстного меню с парсерами и группами парсеров для колонки icol
		/// </summary>
		/// <param name="pos">позиция меню</param>
		/// <param name="ctrl"></param>
		/// <param name="icol"></param>
		protected virtual void RunContextMenuForColumnNumber(Control ctrl, int icol, Point pos) {
			// позиционировать выбранную колонку в центре видимости области
			// предварительного просмотра
			ColumnFormatBase cf = (ColumnFormatBase)m_Settings.columns[icol];
			// Selecting the row makes it current, and mitem_Select later reads the current row to
			// find the column, so this has to happen before the menu is shown.
			this.gridFormatSelectRow(icol);
			this.gridPreviewSelectColumn(icol);

			ContextMenu context = new ContextMenu();
			// PredefinedIns is null in this class, so a derived class must return an instance
			// before this menu can open. Single parsers become top-level items, and each group
			// becomes a submenu holding its own parsers.
			foreach (ICellParser icell in PredefinedIns.TableParsers.Parsers)
				context.MenuItems.Add(CreateMenuItem(icell, cf.Parsers));
			foreach (GroupParsers group in PredefinedIns.TableParsers.GroupParsers) {
				MenuItem mitem = new MenuItem(group.Name);
				context.MenuItems.Add(mitem);

				foreach (ICellParser icell in group.Parsers)
					mitem.MenuItems.Add(CreateMenuItem(icell, cf.Parsers));
			}

			// The menu is shifted 30 pixels above the given point.
			pos.Y = pos.Y - 30;
			context.Show(ctrl, pos);
		}

		/// <summary>
		/// Выбрать из списка парсеров парсеры пользовательских полей
		/// </summary>
		/// <param name="parsers">список парсеров</param>
		/// <returns></returns>
		public static IList<ICellParser> GetCustomFields(IList parsers) {
			IList<ICellParser> list = new List<ICellParser>();
			foreach (ICellParser icell in parsers) {
				// Keeps parsers whose runtime type is CustomFieldFormatBase or derives from it, in
				// their original order, in a new list.
				if (typeof(CustomFieldFormatBase).IsAssignableFrom(icell.GetType())) {
					list.Add(icell);
				}
			}
			return list;
		}

		protected virtual void ShowCustomFieldForm(object o, EventArgs e) {

		}

		/// <summary>
		/// Создать пункт меню для парсера; пункт отмечен, если парсер
		/// уже выбран для колонки
		/// </summary>
		/// <param name="parser"></param>
		/// <param name="parsers"></param>
		/// <returns></returns>
		protected virtual MenuItem CreateMenuItem(ICellParser parser, ArrayList parsers) {
			MenuItem mitem = new MenuItem(parser.Name);
			// The check mark reflects whether the column's list already holds this same parser.
			mitem.Checked = parsers.Contains(parser);
			mitem.Click += new EventHandler(mitem_Select);
			return mitem;
		}

		/// <summary>
		/// Добавить выбранный в меню парсер в текущую колонку или удалить его оттуда
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected virtual void mitem_Select(object sender, EventArgs e) {
			MenuItem mitem = (MenuItem)sender;
			string text = mitem.Text;
			// The target column is the format grid's current row, set earlier by
			// RunContextMenuForColumnNumber.
			int icol = ((Xceed.Grid.DataRow)gridFormat.CurrentRow).Index;
			// определить обьект класса, производного от ColumnFormatBase
			ColumnFormatBase c = (ColumnFormatBase)m_Settings.columns[icol];
			ArrayList a = c.Parsers;

			// обратиться к именному списку парсеров и выбрать парсер с заданным именем
			ICellParser i = PredefinedIns.TableParsers.FindParserByName(text);
			// если парсер уже выбран - удалить, иначе добавить
			if (a.Contains(i))
				a.Remove(i);
			else a.Add(i);
			this.UpdateColumnAfterChanging(icol);
		}

		/// <summary>
		/// копирование списка 
		/// </summary>
		/// <param name="arr"></param>
		/// <param name="newArr"></param>
		protected void CopyArrayList(ArrayList arr, ArrayList newArr) {
			// Appends to newArr without clearing it first; the parser objects are shared, not
			// duplicated.
			foreach (ICellParser str in arr) {
				newArr.Add(str);
			}
		}

		/// <summary>
		/// проверка наличия парсера
		/// </summary>
		/// <param name="parsers"></param>
		/// <param name="name"></param>
		/// <returns></returns>
		protected bool NotContainsName(ArrayList parsers, string name) {
			// Returns true for an empty list or when no parser has exactly this name.
			foreach (ICellParser str in parsers) {
				if (str.Name == name) {
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// проверка типа парсера на совпадение
		/// </summary>
		/// <param name="parsers"></param>
		/// <param name="type"></param>
		/// <returns></returns>
		protected bool NotContainsType(ArrayList parsers, string type) {
			// Returns true for an empty list or when no parser has exactly this type.
			foreach (ICellParser str in parsers) {
				if (str.Type == type) {
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// удаление парсеров заданного типа
		/// </summary>
		/// <param name="parsers"></param>
		/// <param name="type"></param>
		protected void DeleteType(ArrayList parsers, string type) {
			bool flag = false;
			foreach (ICellParser parser in parsers) {
				if (parser.Type == type) {
					break;
				}
			}
			if (!flag) {
				// Matching parsers are gathered into a separate list first, because removing items
				// from an ArrayList while enumerating it throws InvalidOperationException.
				ArrayList deleteParsers = new ArrayList();
				foreach (ICellParser parser in parsers) {
					if (parser.Type == type) {
						deleteParsers.Add(parser);
					}
				}
				this.DeleteParser(deleteParsers, parsers);
			}
		}

		/// <summary>
		/// список парсеров, которые необходимо удалить
		/// </summary>
		/// <param name="deleteParsers"></param>
		/// <param name="parsers"></param>
		protected void DeleteParser(ArrayList deleteParsers, ArrayList parsers) {
			foreach (ICellParser parser in deleteParsers) {
				// Remove drops the first matching entry for each listed parser.
				parsers.Remove(parser);
			}
		}

        private void SaveOptions_linkLabelLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            using (SaveFileDialog fd = new SaveFileDialog()) {
                fd.DefaultExt = ".import.settings.xml";
                fd.Filter = "Настройки импорта контрагентов|*.import.settings.xml|Все файлы|*.*";
                // The dialog starts in the application's folder, and RestoreDirectory puts the
                // process's current directory back after the dialog closes.
                fd.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath);
                fd.Title = "Сохранить настройки импорта контрагентов в файл";
                fd.RestoreDirectory = true;

                // Nothing is written if the user cancels.
                if (fd.ShowDialog() == DialogResult.OK) {
                    string fileName = fd.FileName;
                    try {
                        m_Settings.Save(fileName);
                    }
                    catch (Exception exx) {
                        string strMessage = String.Format("Не могу записать настройки импорта контрагентов в файл\r\n{0}", fileName);
                        log.Error(strMessage, exx);
                        Alert.Error(this, strMessage, exx);
                        return;
                    }
                }
            }
        }
    }
}
