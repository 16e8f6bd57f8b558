/*
 * Shows the outcome of a file import in two grids: the source grid lists each rule of the
 * controller's Groups (number, name, rendered format text, include flag), and the destination grid
 * shows records loaded from the model. LoadReport must run first, because it stores the model and
 * controller that every handler reads. Source row i, destination column i and Groups[i] all refer
 * to the same rule, so selecting one highlights the others. Right-click, double-click or Enter
 * opens a menu built from the registry that a subclass's GetMenuSource supplies; a menu click
 * toggles an entry in the rule's Elements and re-renders that row through RefreshRow.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using log4net;
using Xceed.Grid;
using PersonalPropertyReports;
using App.Resources;
using DataRow = Xceed.Grid.DataRow;

namespace App.Import2
{
	public class ResultsView : UserControl
	{
		public Panel MainPanel;
		protected CheckBox OptionCheckThree;
		protected CheckBox OptionCheckTwo;
		protected CheckBox OptionCheckOne;
		protected CheckBox LockOptionsCheck;
		private GroupBox flagsGroup;
		private Label sourceFormatLabel;
		private DataRow sourceDataRow;

		private GroupByRow sourceGroupByRow;
		private ColumnManagerRow sourceColumnManagerRow;
		private GroupByRow destGroupByRow;
		private ColumnManagerRow destColumnManagerRow;
		private DataRow destDataRow;

		protected GridControl MainGrid;
		private GridControl destGrid;

		private Container components;
		protected IItemSet CurrentModel;
		protected Document2 CurrentController;
		private System.Windows.Forms.LinkLabel actualFormatLink;

		/// <summary>
		/// The as-cast returns null when the panel's parent is not an IEditorSession.
		/// </summary>
		protected IEditorSession GetParentHost()
		{
				return this.MainPanel.Parent as IEditorSession;
		}

		/// <summary>
		/// Both grids get a hidden GroupByRow and a ColumnManagerRow as fixed headers;
		/// ResetSourceGrid and ResetDestGrid re-add these same row objects after Clear.
		/// </summary>
		private void InitializeComponent()
		{
		this.MainPanel = new System.Windows.Forms.Panel();
		this.MainGrid = new Xceed.Grid.GridControl();
		this.sourceDataRow = new Xceed.Grid.DataRow();
		this.sourceGroupByRow = new Xceed.Grid.GroupByRow();
		this.sourceColumnManagerRow = new Xceed.Grid.ColumnManagerRow();
		this.destGrid = new Xceed.Grid.GridControl();
		this.destDataRow = new Xceed.Grid.DataRow();
		this.destGroupByRow = new Xceed.Grid.GroupByRow();
		this.destColumnManagerRow = new Xceed.Grid.ColumnManagerRow();
		this.sourceFormatLabel = new System.Windows.Forms.Label();
		this.flagsGroup = new System.Windows.Forms.GroupBox();
		this.OptionCheckThree = new System.Windows.Forms.CheckBox();
		this.OptionCheckTwo = new System.Windows.Forms.CheckBox();
		this.OptionCheckOne = new System.Windows.Forms.CheckBox();
		this.LockOptionsCheck = new System.Windows.Forms.CheckBox();
		this.actualFormatLink = new System.Windows.Forms.LinkLabel();
		this.MainPanel.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)(this.MainGrid)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.sourceDataRow)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.sourceColumnManagerRow)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.destGrid)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.destDataRow)).BeginInit();
		((System.ComponentModel.ISupportInitialize)(this.destColumnManagerRow)).BeginInit();
		this.flagsGroup.SuspendLayout();
		this.SuspendLayout();
		// 
		// _panelMain
		// 
		this.MainPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
		this.MainPanel.Controls.Add(this.actualFormatLink);
		this.MainPanel.Controls.Add(this.MainGrid);
		this.MainPanel.Controls.Add(this.destGrid);
		this.MainPanel.Controls.Add(this.sourceFormatLabel);
		this.MainPanel.Controls.Add(this.flagsGroup);
		this.MainPanel.Location = new System.Drawing.Point(0, 0);
		this.MainPanel.Name = "_panelMain";
		this.MainPanel.Size = new System.Drawing.Size(600, 420);
		this.MainPanel.TabIndex = 0;
		this.MainPanel.Resize += new System.EventHandler(this.OnMainPanelResize);
		// 
		// _gridSource
		// 
		this.MainGrid.AllowCellNavigation = true;
		this.MainGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
		// 
		// _gridSource.DataRowTemplate
		// 
		this.MainGrid.DataRowTemplate = this.sourceDataRow;
		// 
		// _gridSource.FixedHeaderRows
		// 
		this.MainGrid.FixedHeaderRows.Add(this.sourceGroupByRow);
		this.MainGrid.FixedHeaderRows.Add(this.sourceColumnManagerRow);
		this.MainGrid.HideSelection = false;
		this.MainGrid.Location = new System.Drawing.Point(16, 16);
		this.MainGrid.Name = "_gridSource";
		this.MainGrid.Size = new System.Drawing.Size(568, 139);
		this.MainGrid.TabIndex = 1;
		this.MainGrid.WordWrap = true;
		this.MainGrid.CurrentRowChanged += new System.EventHandler(this.OnSourceCurrentRowChanged);
		// 
		// gridSource_dataRow1
		// 
		this.sourceDataRow.AutoHeightMode = Xceed.Grid.AutoHeightMode.Minimum;
		this.sourceDataRow.FitHeightToEditors = false;
		// 
		// GroupByRow1
		// 
		this.sourceGroupByRow.AllowGroupingModification = false;
		this.sourceGroupByRow.AllowSort = false;
		this.sourceGroupByRow.VisibleWhenCollapsed = false;
		this.sourceGroupByRow.Visible = false;
		// 
		// ColumnManagerRow1
		// 
		this.sourceColumnManagerRow.AllowSort = false;
		// 
		// _gridDest
		// 
		this.destGrid.AllowCellNavigation = true;
		this.destGrid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
		// 
		// _gridDest.DataRowTemplate
		// 
		this.destGrid.DataRowTemplate = this.destDataRow;
		// 
		// _gridDest.FixedHeaderRows
		// 
		this.destGrid.FixedHeaderRows.Add(this.destGroupByRow);
		this.destGrid.FixedHeaderRows.Add(this.destColumnManagerRow);
		this.destGrid.Location = new System.Drawing.Point(16, 188);
		this.destGrid.Name = "_gridDest";
		this.destGrid.Size = new System.Drawing.Size(568, 175);
		this.destGrid.TabIndex = 3;
		this.destGrid.WordWrap = true;
		this.destGrid.CurrentColumnChanged += new System.EventHandler(this.OnDestCurrentColumnChanged);
		// 
		// gridDest_dataRow1
		// 
		this.destDataRow.AllowCellNavigation = true;
		this.destDataRow.AutoHeightMode = Xceed.Grid.AutoHeightMode.Minimum;
		this.destDataRow.CanBeCurrent = true;
		this.destDataRow.CanBeSelected = false;
		// 
		// GroupByRow2
		// 
		this.destGroupByRow.AllowGroupingModification = false;
		this.destGroupByRow.AllowSort = false;
		this.destGroupByRow.Visible = false;
		// 
		// ColumnManagerRow2
		// 
		this.destColumnManagerRow.AllowCellNavigation = true;
		this.destColumnManagerRow.AllowSort = false;
		// 
		// _labelSourceFormat
		// 
		this.sourceFormatLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
		this.sourceFormatLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.sourceFormatLabel.Location = new System.Drawing.Point(16, 172);
		this.sourceFormatLabel.Name = "_labelSourceFormat";
		this.sourceFormatLabel.Size = new System.Drawing.Size(271, 16);
		this.sourceFormatLabel.TabIndex = 2;
		this.sourceFormatLabel.Text = "Данные имели следующую структуру:";
		// 
		// _groupBox_FileFormats
		// 
		this.flagsGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
		this.flagsGroup.Controls.Add(this.OptionCheckThree);
		this.flagsGroup.Controls.Add(this.OptionCheckTwo);
		this.flagsGroup.Controls.Add(this.OptionCheckOne);
		this.flagsGroup.Controls.Add(this.LockOptionsCheck);
		this.flagsGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.flagsGroup.Location = new System.Drawing.Point(16, 370);
		this.flagsGroup.Name = "_groupBox_FileFormats";
		this.flagsGroup.Size = new System.Drawing.Size(568, 40);
		this.flagsGroup.TabIndex = 4;
		this.flagsGroup.TabStop = false;
		this.flagsGroup.Text = "Флаги";
		// 
		// _checkBox_Flag_SuppressReceipt
		// 
		this.OptionCheckThree.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
		this.OptionCheckThree.Checked = true;
		this.OptionCheckThree.CheckState = System.Windows.Forms.CheckState.Checked;
		this.OptionCheckThree.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.OptionCheckThree.Location = new System.Drawing.Point(228, 12);
		this.OptionCheckThree.Name = "_checkBox_Flag_SuppressReceipt";
		this.OptionCheckThree.Size = new System.Drawing.Size(114, 24);
		this.OptionCheckThree.TabIndex = 2;
		this.OptionCheckThree.Text = "Без квитанций";
		// 
		// _checkBox_Flag_SuppressValidation
		// 
		this.OptionCheckTwo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
		this.OptionCheckTwo.Checked = true;
		this.OptionCheckTwo.CheckState = System.Windows.Forms.CheckState.Checked;
		this.OptionCheckTwo.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.OptionCheckTwo.Location = new System.Drawing.Point(131, 12);
		this.OptionCheckTwo.Name = "_checkBox_Flag_SuppressValidation";
		this.OptionCheckTwo.Size = new System.Drawing.Size(89, 24);
		this.OptionCheckTwo.TabIndex = 1;
		this.OptionCheckTwo.Text = "Без СКЗИ";
		// 
		// _checkBox_Flag_SuppressFLC
		// 
		this.OptionCheckOne.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
		this.OptionCheckOne.Checked = true;
		this.OptionCheckOne.CheckState = System.Windows.Forms.CheckState.Checked;
		this.OptionCheckOne.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.OptionCheckOne.Location = new System.Drawing.Point(8, 12);
		this.OptionCheckOne.Name = "_checkBox_Flag_SuppressFLC";
		this.OptionCheckOne.Size = new System.Drawing.Size(115, 24);
		this.OptionCheckOne.TabIndex = 0;
		this.OptionCheckOne.Text = "Без ФЛК";
		// 
		// _checkBox_Flag_Unformatted
		// 
		this.LockOptionsCheck.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
		this.LockOptionsCheck.Checked = true;
		this.LockOptionsCheck.CheckState = System.Windows.Forms.CheckState.Checked;
		this.LockOptionsCheck.FlatStyle = System.Windows.Forms.FlatStyle.System;
		this.LockOptionsCheck.Location = new System.Drawing.Point(384, 12);
		this.LockOptionsCheck.Name = "_checkBox_Flag_Unformatted";
		this.LockOptionsCheck.Size = new System.Drawing.Size(168, 24);
		this.LockOptionsCheck.TabIndex = 3;
		this.LockOptionsCheck.Text = "Данные без преобразований";
		this.LockOptionsCheck.CheckedChanged += new System.EventHandler(this.OnLockOptionsCheckedChanged);
		// 
		// _linkActualFormat
		// 
		this.actualFormatLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
		this.actualFormatLink.Location = new System.Drawing.Point(411, 157);
		this.actualFormatLink.Name = "_linkActualFormat";
		this.actualFormatLink.Size = new System.Drawing.Size(180, 23);
		this.actualFormatLink.TabIndex = 7;
		this.actualFormatLink.TabStop = true;
		this.actualFormatLink.Text = "Скачать пример преобразованного файла ...";
		this.actualFormatLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnActualFormatLinkClicked);
		// 
		// box_Box_File
		// 
		this.AutoScroll = true;
		this.Controls.Add(this.MainPanel);
		this.Name = "box_Box_File";
		this.Size = new System.Drawing.Size(600, 420);
		this.MainPanel.ResumeLayout(false);
		((System.ComponentModel.ISupportInitialize)(this.MainGrid)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.sourceDataRow)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.sourceColumnManagerRow)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.destGrid)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.destDataRow)).EndInit();
		((System.ComponentModel.ISupportInitialize)(this.destColumnManagerRow)).EndInit();
		this.flagsGroup.ResumeLayout(false);
		this.ResumeLayout(false);
		}

		/// <summary>
		/// Source table: row i mirrors Groups[i]; RefreshRow rewrites column 2 and ToggleIncluded
		/// rewrites column 3.
		/// </summary>
		private DataTable dataTable;
		/// <summary>
		/// Replaced on every FillFormatsGrid; its column count limits how many rules
		/// FillSourceTable will list.
		/// </summary>
		private DataTable formatsTable;
		/// <summary>
		/// Shown instead of a rule's text when that text equals the fixed marker; ApplyCellFont
		/// compares against it case-insensitively to style it italic and green.
		/// </summary>
		private string emptyColumnText = "zzzkMailerGrid (доп. пустая колонка для выпрямления)";
		private string markerPrefix = StringTable.BsQ();

		/// <summary>
		/// CanShowOptions is virtual and runs inside this constructor, so an override executes
		/// before the subclass's constructor body. When it returns false, the flags group is
		/// removed and the destination grid takes its height, e.g. 175 + 40 = 215.
		/// </summary>
		public ResultsView()
		{
				dataTable = new DataTable("tableData");
				this.formatsTable = new DataTable("tableFormats");

			this.InitializeComponent();
			if (!this.CanShowOptions())
			{
				this.MainPanel.Controls.Remove(this.flagsGroup);
				this.destGrid.Height = this.destGrid.Height + this.flagsGroup.Height;
			}
		}

		protected virtual bool CanShowOptions()
		{
			return false;
		}

		public virtual ModuleProvider GetMenuSource()
		{
			return null;
		}

		/// <summary>
		/// With 49 records the StringTable text is shown; with 50 or more the label reads "records
		/// 1–50 of N". The order matters: the controller is reset first, and formats are filled
		/// before the source, because FillSourceTable compares against formatsTable. Header heights
		/// are adjusted last, since they need destination rows.
		/// </summary>
		public void LoadReport(IItemSet aa, Document2 ab)
		{
			this.CurrentModel = aa;
			this.CurrentController = ab;
			this.sourceFormatLabel.Text = ((50 > this.CurrentModel.Count()) ? string.Format(StringTable.BsR()) : "Загружен файл (показаны записи с 1-й по 50-ю, всего записей: " + this.CurrentModel.Count() + "):");
			this.CurrentController.Reset();
			this.UpdateRawDataOption();
			this.FillFormatsGrid();
			this.FillSourceGrid();
			this.HighlightColumn(0);
			this.AdjustHeaderRowHeights();
		}

		/// <summary>
		/// The base implementation always allows.
		/// </summary>
		public virtual void SetAllowed(ref bool aa)
		{
			aa = true;
		}

		protected override void Dispose(bool aa)
		{
			if (aa && this.components != null)
			{
				((IDisposable)this.components).Dispose();
			}
			base.Dispose(aa);
		}

		/// <summary>
		/// Clear drops the data-row template and header rows, so they are attached again before
		/// rebinding.
		/// </summary>
		private void ResetSourceGrid()
		{
			this.MainGrid.Clear();
			this.MainGrid.DataRowTemplate = this.sourceDataRow;
			this.MainGrid.FixedHeaderRows.Add(this.sourceGroupByRow);
			this.MainGrid.FixedHeaderRows.Add(this.sourceColumnManagerRow);
		}

		/// <summary>
		/// Создание и наполнение DataTable (колонки c 1 - начинается)
		/// </summary>
		private DataTable CreateSourceTable()
		{
			// Four columns: number, the owner's first plural form, a format column named from the
			// second form, and a bool include flag.
			DataTable aa = new DataTable("tableData");
			global::App.CreditorDemands.PluralForm ab = this.CurrentModel.Owner();
			DataColumn ac = new DataColumn("№");
			DataColumn ad = new DataColumn(ab.Pluralize(1));
			DataColumn ae = new DataColumn("Формат ячейки " + ab.Pluralize(2).ToLower());
			DataColumn af = new DataColumn(" ", typeof(bool));
			aa.Columns.AddRange(new DataColumn[] { ac, ad, ae, af });
			this.FillSourceTable(aa);
			return aa;
		}

		/// <summary>
		/// Rows are numbered from 1. They are added only when Groups.Count is at most the
		/// formatsTable column count. For example, 5 rules against 4 format columns leave the table
		/// empty.
		/// </summary>
		private void FillSourceTable(DataTable aa)
		{
			int num = 1;
			if (this.CurrentController.Groups.Count <= this.formatsTable.Columns.Count)
			{
				foreach (Rule gSourceColumn in this.CurrentController.Groups)
				{
					string text = gSourceColumn.ToText();
					if (text == "<<бзв>>")
					{
						text = this.emptyColumnText;
					}
					System.Data.DataRow dataRow = aa.NewRow();
					dataRow[0] = num++;
					dataRow[1] = gSourceColumn.Name;
					dataRow[2] = text;
					dataRow[3] = gSourceColumn.IsOptional;
					aa.Rows.Add(dataRow);
				}
			}
		}

		/// <summary>
		/// Подключение обработчиков событий для ячеек левого GridControl, реализующих DataRow
		/// </summary>
		private void AttachSourceCellHandlers()
		{
			// The first three cells open the rule's menu; the fourth cell, bound to the bool
			// column, toggles inclusion instead.
			for (int i = 0; i < 3; i++)
			{
				Cell cell = this.MainGrid.DataRowTemplate.Cells[i];
				cell.DoubleClick += this.OnSourceCellDoubleClick;
				cell.KeyDown += this.OnSourceCellKeyDown;
				cell.MouseDown += this.OnSourceCellMouseDown;
			}
			Cell Cell = this.MainGrid.DataRowTemplate.Cells[3];
			Cell.Click += this.OnIncludeCellClick;
			Cell.KeyDown += this.OnIncludeCellKeyDown;
		}

		/// <summary>
		/// Runs only once four columns are bound. Column 2 takes what remains: at width 568 it gets
		/// 568 − 30 − 120 − 110 − 40 = 268.
		/// </summary>
		private void AdjustSourceColumnWidths()
		{
			if (this.MainGrid.Width > 300 && this.MainGrid.Columns.Count == 4)
			{
				this.MainGrid.Columns[0].Width = 30;
				this.MainGrid.Columns[1].Width = 120;
				this.MainGrid.Columns[3].Width = 110;
				this.MainGrid.Columns[2].Width = this.MainGrid.Width - this.MainGrid.Columns[0].Width - this.MainGrid.Columns[1].Width - this.MainGrid.Columns[3].Width - 40;
			}
		}

		/// <summary>
		/// Перерисовка левого (source) GridControl-а
		/// </summary>
		private void FillSourceGrid()
		{
			// The table is rebuilt before binding, and fonts are applied only after EndInit, when
			// the DataRows exist.
			this.dataTable = this.CreateSourceTable();
			this.MainGrid.BeginInit();
			this.ResetSourceGrid();
			this.MainGrid.DataSource = ViewFactory.CreateView(this.dataTable);
			this.AdjustSourceColumnWidths();
			this.AttachSourceCellHandlers();
			this.MainGrid.EndInit();

			foreach (DataRow dataRow in this.MainGrid.DataRows)
			{
				this.ApplyCellFont(dataRow.Cells[2]);
			}
		}

		private void ApplyCellFont(Cell aa)
		{
			FontStyle fontStyle;
			if (string.Compare(aa.Value.ToString(), this.emptyColumnText, true) == 0)
			{
				fontStyle = FontStyle.Italic;
				aa.ForeColor = Color.Green;
			}
			else
			{
				fontStyle = FontStyle.Bold;
				aa.ResetForeColor();
			}
			aa.Font = new Font("Tahoma", 8.25f, fontStyle, GraphicsUnit.Point, 204);
		}

		private void ResetDestGrid()
		{
			this.destGrid.Clear();
			this.destGrid.DataRowTemplate = this.destDataRow;
			this.destGrid.FixedHeaderRows.Add(this.destGroupByRow);
			this.destGrid.FixedHeaderRows.Add(this.destColumnManagerRow);
		}

		/// <summary>
		/// Rows before Offset − 1 get full-content auto height; with Offset 3 that is rows 0 and 1.
		/// </summary>
		private void AdjustHeaderRowHeights()
		{
			for (int i = 0; i < this.CurrentController.Offset - 1; i++)
			{
				this.destGrid.DataRows[i].AutoHeightMode = AutoHeightMode.AllContent;
			}
		}

		/// <summary>
		/// This depends on whether the controller has a group with the StringTable name. Without
		/// it, the raw-data box is unchecked and hidden, so its change handler does nothing. With
		/// it, the flags are disabled explicitly, because CheckedChanged does not fire when Checked
		/// was already true.
		/// </summary>
		private void UpdateRawDataOption()
		{
			if (this.CurrentController.FindGroupByName(StringTable.Bss()) == null)
			{
				this.LockOptionsCheck.Checked = false;
				this.LockOptionsCheck.Visible = false;
				return;
			}
			this.LockOptionsCheck.Checked = true;
			this.LockOptionsCheck.Visible = true;
			this.SetFlagsEnabled(false);
		}

		private void SetFlagsEnabled(bool aa)
		{
			this.OptionCheckTwo.Enabled = aa;
			this.OptionCheckOne.Enabled = aa;
			this.OptionCheckThree.Enabled = aa;
		}

		private void FillFormatsGrid()
		{
				// A fresh table on each load, filled from the model by RecordBrowser.LoadRecords
				// before binding.
				this.formatsTable = new DataTable("tableFormats");

				global::App.Formats2.RecordBrowser.LoadRecords(this.CurrentModel, this.formatsTable);
			this.destGrid.BeginInit();
			this.ResetDestGrid();
			this.destGrid.DataSource = ViewFactory.CreateView(this.formatsTable);
			this.AttachDestCellHandlers();
			this.destGrid.EndInit();
		}

		/// <summary>
		/// Подключение обработчиков событий для ячеек правого GridControl, реализующих DataRow
		/// (задание правил формирования одной записи)
		/// </summary>
		private void AttachDestCellHandlers()
		{
			// Every destination cell opens the menu for its column index, which is the rule index.
			foreach (DataCell dcCell in this.destGrid.DataRowTemplate.Cells)
			{
				dcCell.DoubleClick += this.OnDestCellDoubleClick;
				dcCell.KeyDown += this.OnDestCellKeyDown;
				dcCell.MouseDown += this.OnDestCellMouseDown;
			}
		}

		/// <summary>
		/// Re-renders Groups[aa] into column 2 of the source table. When Parsers contains the
		/// StringTable key, the text is split on commas with empty parts dropped. Each position
		/// IndexOf reports is used as an index into that array, and the part there is wrapped as
		/// prefix + "&lt;/&gt;" + part + "&lt;/&gt;". For example, text "a,b,c" with matches at 0
		/// and 2 wraps "a" and "c". The parts are then joined, each followed by the Pf separator,
		/// and the last character is removed.
		/// </summary>
		protected void RefreshRow(int aa)
		{
			Rule gSourceColumn = (Rule)this.CurrentController.Groups[aa];
			string text = gSourceColumn.ToText();
			if (text == "<<бзв>>")
			{
				text = this.emptyColumnText;
			}
			if (gSourceColumn.Parsers.IndexOf(StringTable.atx()) >= 0)
			{
				string[] array = text.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
				int num = gSourceColumn.Parsers.IndexOf(StringTable.atx());
				while (num > -1)
				{
					if (num == 0)
					{
						array[num] = this.markerPrefix + "</>" + array[num].Replace(StringTable.CachedString745(), string.Empty) + "</>";
					}
					else
					{
						string text2 = array[num].Replace(StringTable.CachedString745(), string.Empty);
						array[num] = StringTable.CachedString745() + this.markerPrefix + "</>" + text2 + "</>";
					}
					num = gSourceColumn.Parsers.IndexOf(StringTable.atx(), num + 1);
				}
				this.dataTable.Rows[aa][2] = string.Empty;
				foreach (string value in array)
				{
					System.Data.DataRow dataRow = this.dataTable.Rows[aa];
					dataRow[2] = string.Concat(dataRow[2]?.ToString(), value, StringTable.Pf());
				}
				StringBuilder stringBuilder = new StringBuilder(this.dataTable.Rows[aa][2].ToString());
				this.dataTable.Rows[aa][2] = stringBuilder.Remove(stringBuilder.Length - 1, 1);
			}
			else
			{
				this.dataTable.Rows[aa][2] = text;
			}
			this.ApplyCellFont(((DataRow)this.MainGrid.DataRows[aa]).Cells[2]);
		}

		/// <summary>
		/// Flips the stored bool, writes it to the rule's IsOptional, and writes it back so the
		/// table and the rule agree.
		/// </summary>
		private void ToggleIncluded(int aa)
		{
			Rule gSourceColumn = (Rule)this.CurrentController.Groups[aa];
			gSourceColumn.IsOptional = !(bool)this.dataTable.Rows[aa][3];
			this.dataTable.Rows[aa][3] = gSourceColumn.IsOptional;
		}

		/// <summary>
		/// Enter reuses the double-click path with null event args.
		/// </summary>
		private void OnSourceCellKeyDown(object aa, KeyEventArgs ab)
		{
			if (ab.KeyData == Keys.Return)
			{
				this.OnSourceCellDoubleClick(aa, null);
			}
		}

		private void OnSourceCellDoubleClick(object aa, EventArgs ab)
		{
			DataCell DataCell = (DataCell)aa;
			this.ShowRowContextMenu(((DataRow)DataCell.ParentRow).Index);
		}

		private void OnDestCellKeyDown(object aa, KeyEventArgs ab)
		{
			if (ab.KeyData == Keys.Return)
			{
				this.OnDestCellDoubleClick(aa, null);
			}
		}

		/// <summary>
		/// The destination grid maps columns to rules, so the column index is passed, not the row
		/// index.
		/// </summary>
		private void OnDestCellDoubleClick(object aa, EventArgs ab)
		{
			DataCell DataCell = (DataCell)aa;
			this.ShowRowContextMenu(DataCell.ParentColumn.Index);
		}

		private void OnIncludeCellKeyDown(object aa, KeyEventArgs ab)
		{
			if (ab.KeyData == Keys.Return)
			{
				this.OnIncludeCellClick(aa, null);
			}
		}

		private void OnIncludeCellClick(object aa, EventArgs ab)
		{
			DataCell DataCell = (DataCell)aa;
			this.ToggleIncluded(((DataRow)DataCell.ParentRow).Index);
		}

		private void OnMainPanelResize(object aa, EventArgs ab)
		{
			this.AdjustSourceColumnWidths();
		}

		/// <summary>
		/// Setting CurrentColumn raises CurrentColumnChanged; that handler acts only while destGrid
		/// has focus, so calls driven from the source grid do not echo back.
		/// </summary>
		protected void SelectColumn(int aa)
		{
			this.HighlightColumn(aa);
			Column column = this.destGrid.Columns[aa];
			column.BringIntoView();
			destGrid.CurrentColumn = column;
		}

		/// <summary>
		/// Rows before Offset are only greyed, whatever the selection. In the remaining rows, cells
		/// of column aa get highlight colours and all others are reset.
		/// </summary>
		private void HighlightColumn(int aa)
		{
			foreach (DataRow dataRow in this.destGrid.DataRows)
			{
				foreach (DataCell dataCell in dataRow.Cells)
				{
					if (dataRow.Index < this.CurrentController.Offset)
					{
						dataCell.ForeColor = Color.Gray;
					}
					else if (dataCell.ParentColumn.Index == aa)
					{
						dataCell.BackColor = SystemColors.Highlight;
						dataCell.ForeColor = SystemColors.HighlightText;
					}
					else
					{
						dataCell.ResetBackColor();
						dataCell.ResetForeColor();
					}
				}
			}
		}

		/// <summary>
		/// Выбор строки (показ выделения) в левом (source) GridControl-е
		/// и установка вертикальной прокрутки
		/// </summary>
		/// <param name="aa">номер выбираемой строки</param>
		protected void SelectRow(int aa)
		{
			// An out-of-range index is ignored silently.
			if (this.MainGrid.DataRows.Count > aa)
			{
				this.MainGrid.SelectedRows.Clear();
				DataRow dataRow = this.MainGrid.DataRows[aa];
				dataRow.IsSelected = true;
				this.MainGrid.CurrentRow = dataRow;
				dataRow.BringIntoView();
			}
		}

		private void OnLockOptionsCheckedChanged(object aa, EventArgs ab)
		{
			if (this.LockOptionsCheck.Visible)
			{
				this.SetFlagsEnabled(!this.LockOptionsCheck.Checked);
			}
		}

		/// <summary>
		/// The focus check limits syncing to user navigation in this grid, not programmatic
		/// changes.
		/// </summary>
		private void OnDestCurrentColumnChanged(object aa, EventArgs ab)
		{
			Column column = ((GridControl)aa).CurrentColumn;
			if (this.destGrid.Focused && column != null)
			{
				this.SelectRow(column.Index);
				this.SelectColumn(column.Index);
			}
		}

		private void OnSourceCurrentRowChanged(object aa, EventArgs ab)
		{
			DataRow dataRow = (DataRow)((GridControl)aa).CurrentRow;
			if (this.MainGrid.Focused && dataRow != null)
			{
				this.SelectColumn(dataRow.Index);
			}
		}

		/// <summary>
		/// Обработка клика по правой клавише мыши (для левого GridControl-а):
		/// а) ф-ия находит координаты точки (точка, в которой был нажат ПКМ)
		/// б) ф-я вычисляет точку на левом GridControl-е, в которой зафиксировано событие ПКМ
		/// в) ф-я извлекает индекс выбранной строки и передает его в ф-ию, которая отображает контекстное меню
		/// </summary>
		private void OnSourceCellMouseDown(object aa, MouseEventArgs ab)
		{
			// Mouse coordinates are relative to the cell; adding the cell's bounds gives a point
			// in grid coordinates for the menu.
			if (ab.Button == MouseButtons.Right)
			{
				Point point = new Point(ab.X, ab.Y);
				Cell cell = (Cell)aa;
				point.Offset(cell.Bounds.X, cell.Bounds.Y);
				this.BuildContextMenu(this.MainGrid, ((DataRow)cell.ParentRow).Index, point);
			}
		}

		/// <summary>
		/// Обработка клика по правой клавише мыши (для правого GridControl-а):
		/// а) ф-ия находит координаты точки (точка, в которой был нажат ПКМ)
		/// б) ф-я вычисляет точку на правом GridControl-е, в которой зафиксировано событие ПКМ
		/// в) ф-я извлекает номер выбранной колонки и передает его в ф-ию, которая отображает контекстное меню
		/// </summary>
		private void OnDestCellMouseDown(object aa, MouseEventArgs ab)
		{
			if (ab.Button == MouseButtons.Right)
			{
				Point point = new Point(ab.X, ab.Y);
				Cell cell = (Cell)aa;
				point.Offset(cell.Bounds.X, cell.Bounds.Y);
				this.BuildContextMenu(this.destGrid, cell.ParentColumn.Index, point);
			}
		}


		#region Contextual menu editing

		protected virtual void ShowRowContextMenu(int aa)
		{
			this.ShowContextMenuAtCursor(aa);
		}

		/// <summary>
		/// Used for keyboard and double-click opening: the current cursor position, converted to
		/// MainGrid client coordinates.
		/// </summary>
		protected void ShowContextMenuAtCursor(int aa)
		{
			Point point = new Point(Control.MousePosition.X, Control.MousePosition.Y);
			point = this.MainGrid.PointToClient(point);
			this.BuildContextMenu(this.MainGrid, aa, point);
		}

		/// <summary>
		/// Контекстное меню (редактирование):
		/// - универсальная и если необходимо в других инструментах д/б переопределено;
		/// - вызов меню редактирования в обоих GridControl-ах
		/// </summary>
		/// <param name="aa">GridControl, на котором выбирается контекстное меню</param>
		/// <param name="ab">номер выбранной строки в GridControl-е</param>
		protected virtual void BuildContextMenu(Control aa, int ab, Point ac)
		{
			Rule gSourceColumn = (Rule)this.CurrentController.Groups[ab];
			this.SelectRow(ab);
			this.SelectColumn(ab);
			ContextMenu contextMenu = new ContextMenu();
			foreach (ITextDocument aFunctionInfo in this.GetMenuSource().GetRegistry().Functions)
			{
				contextMenu.MenuItems.Add(this.CreateMenuItem(aFunctionInfo, gSourceColumn.Elements));
			}
			foreach (RuleGroup category in this.GetMenuSource().GetRegistry().Categories)
			{
				global::System.Windows.Forms.MenuItem categoryItem = new global::System.Windows.Forms.MenuItem(category.GetName());
				contextMenu.MenuItems.Add(categoryItem);
				foreach (ITextDocument aFunctionInfo2 in category.GetRules())
				{
					categoryItem.MenuItems.Add(this.CreateMenuItem(aFunctionInfo2, gSourceColumn.Elements));
				}
			}
			ac.Y = ac.Y - 30;
			contextMenu.Show(aa, ac);
		}

		/// <summary>
		/// Keeps, in order, only the items whose type is DefaultFieldParser or derives from it.
		/// </summary>
		public static IList<ITextDocument> FilterMenuOptions(IList aa)
		{
			IList<ITextDocument> ab = new List<ITextDocument>();
			foreach (ITextDocument aFunctionInfo in aa)
			{
				if (typeof(global::App.Formats2.DefaultFieldParser).IsAssignableFrom(aFunctionInfo.GetType()))
				{
					ab.Add(aFunctionInfo);
				}
			}
			return ab;
		}

		protected virtual void OnMenuOpening(object aa, EventArgs ab)
		{
		}

		/// <summary>
		/// The item is checked when the rule's Elements already contain this function.
		/// </summary>
		protected virtual MenuItem CreateMenuItem(ITextDocument aa, ArrayList ab)
		{
			MenuItem MenuItem = new MenuItem(aa.Text());
			MenuItem.Checked = ab.Contains(aa);
			MenuItem.Click += this.OnMenuItemClick;
			return MenuItem;
		}

		/// <summary>
		/// The function is looked up by the menu item's text, and the rule comes from MainGrid's
		/// current row. The function is removed if present, otherwise added, and the row is then
		/// re-rendered.
		/// </summary>
		protected virtual void OnMenuItemClick(object aa, EventArgs ab)
		{
			string text = ((MenuItem)aa).Text;
			int rowindex = ((DataRow)this.MainGrid.CurrentRow).Index;
			ArrayList arrayList = ((Rule)this.CurrentController.Groups[rowindex]).Elements;
			ITextDocument aFunctionInfo = this.GetMenuSource().GetRegistry().FindFunction(text);
			if (arrayList.Contains(aFunctionInfo))
			{
				arrayList.Remove(aFunctionInfo);
			}
			else
			{
				arrayList.Add(aFunctionInfo);
			}
			this.RefreshRow(rowindex);
		}

		protected void AddAllOptions(ArrayList aa, ArrayList ab)
		{
			foreach (ITextDocument aFunctionInfo in aa)
			{
				ab.Add(aFunctionInfo);
			}
		}

		/// <summary>
		/// Returns false as soon as any item's Text matches; an empty list yields true.
		/// </summary>
		protected bool IsNameUnused(ArrayList aa, string ab)
		{
			foreach (object obj in aa)
			{
				ITextDocument aFunctionInfo = (ITextDocument)obj;
				if (aFunctionInfo.Text() == ab)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Same check as IsNameUnused, but on Title.
		/// </summary>
		protected bool IsKeyUnused(ArrayList aa, string ab)
		{
			foreach (object obj in aa)
			{
				ITextDocument aFunctionInfo = (ITextDocument)obj;
				if (aFunctionInfo.Title() == ab)
				{
					return false;
				}
			}
			return true;
		}

		protected void RemoveOptionsWithKey(ArrayList aa, string ab)
		{
			bool flag = false;
			foreach (object obj in aa)
			{
				ITextDocument aFunctionInfo = (ITextDocument)obj;
				if (aFunctionInfo.Title() == ab)
				{
					break;
				}
			}
			if (!flag)
			{
				// Matches are collected first, then removed, so the list is not changed while it
				// is being enumerated.
				ArrayList arrayList = new ArrayList();
				foreach (ITextDocument aFunctionInfo2 in aa)
				{
					if (aFunctionInfo2.Title() == ab)
					{
						arrayList.Add(aFunctionInfo2);
					}
				}
				this.RemoveOptions(arrayList, aa);
			}
		}

		protected void RemoveOptions(ArrayList aa, ArrayList ab)
		{
			foreach (ITextDocument aFunctionInfo in aa)
			{
				ab.Remove(aFunctionInfo);
			}
		}

		/// <summary>
		/// Saves the controller's current output to the chosen XML file. Failures are logged and
		/// shown to the user, not rethrown.
		/// </summary>
		private void OnActualFormatLinkClicked(object aa, LinkLabelLinkClickedEventArgs ab)
		{
			using (SaveFileDialog SaveFileDialog = new SaveFileDialog())
			{
				SaveFileDialog.DefaultExt = "xml";
				SaveFileDialog.Filter = "XML-файлы (*.xml)|*.xml";
				SaveFileDialog.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath);
				SaveFileDialog.Title = "Укажите имя формируемого документа";
				SaveFileDialog.RestoreDirectory = true;
				if (SaveFileDialog.ShowDialog() == DialogResult.OK)
				{
					string text = SaveFileDialog.FileName;
					try
					{
						this.CurrentController.Save(text);
					}
					catch (Exception ex)
					{
						string text2 = "Ошибка выполнения экспорта во временный файл ресурса " + text;
						Log.Error(text2, ex);
						global::AmaCore.MessageDisplay.LogAndShowError(this, text2, ex);
					}
				}
			}
		}

		private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		#endregion
	}
}
