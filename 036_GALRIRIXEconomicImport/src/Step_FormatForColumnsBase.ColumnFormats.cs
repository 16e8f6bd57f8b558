/*
 * Lets the user assign a list of cell parsers and a mandatory flag to each source column, then
 * save those settings. DataLoad stores the source and settings, builds the preview grid from the
 * source, and builds the format grid from m_Settings.columns with one row per settings column, so
 * format row i, preview column i and settings column i refer to the same column. Double-click,
 * Enter or right-click on either grid opens a menu of predefined parsers. Picking an item toggles
 * that parser in the column's list and redraws the format cell. Selecting a row in one grid
 * highlights the matching column in the other.
 */
using System;
using System.Collections;
using System.Data;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;
using System.IO;
using System.Text;

using Xceed.Grid;
using OBVEVO.Common.CS;
using log4net;

using DataRow = Xceed.Grid.DataRow;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// Summary description for Step_FormatForColumns.
	/// </summary>
	public partial class Step_FormatForColumnsBase : System.Windows.Forms.UserControl
	{
        /// <summary>
        /// Для всех студий эта часть одинакова
        /// </summary>
        /// <remarks>
        ///Log4net will log this event to right class. Do not use inheritance when create your own logger!
        /// </remarks>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger
                (System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// IsInitBottomPanel is virtual and is read inside the constructor, so a derived override
        /// runs before the derived constructor body and must not rely on fields set there. When it
        /// returns false, the natural-person group box is taken off the panel and the preview grid
        /// grows by that box's height to fill the gap.
        /// </summary>
        public Step_FormatForColumnsBase()
        {
            // Required for Win Form Designer support
            //
            InitializeComponent();
            //
            // Add any constructor code after InitializeComponent call
            // 
            
            if (!this.IsInitBottomPanel)
            {
                this.pnl.Controls.Remove(this.gboxNaturalPerson_Checker);
                this.gridPreview.Height += this.gboxNaturalPerson_Checker.Height;
            }

        }

        /// <summary>
        /// The base returns false, so the constructor removes the bottom group box; a derived step
        /// overrides this to keep it.
        /// </summary>
        protected virtual bool IsInitBottomPanel
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// The base returns null, and both the context menu and mitem_Select read TableParsers from
        /// it without a null check, so a derived step must override this before parsers can be
        /// chosen.
        /// </summary>
        public virtual PredefinedBase PredefinedIns
        {
            get
            {
                return null;
            }
        }


        /// <summary>
        /// The order matters. FixParsers runs before any grid is built. The preview table must
        /// exist before InitData, because FillDataTableCells compares the settings column count
        /// with dtTablePreview's columns. SelectColumn and FillTable_Source_Down walk the preview
        /// rows, so they run last.
        /// </summary>
        public void DataLoad(ISource source, SettingsBase settings)
        {
            m_Source = source;
            m_Settings = settings;

            // Fewer than 50 source rows gives the plain title; 200 rows, for example, gives the
            // variant showing 50 of 200.
            lTablePreview.Text = 
                (source.Count < 50)
                ? string.Format("Предварительный просмотр")
                : string.Format("Предварительный просмотр (первые {0} из {1})", 50, source.Count);

            this.m_Settings.FixParsers();

            ParseByTypeColumn();

            FillTable_Preview();

            InitData();

            SelectColumn(0);

            FillTable_Source_Down();
        }

        /// <summary>
        /// The base accepts the step unconditionally; an override can set result to false to report
        /// failure.
        /// </summary>
        public virtual void DataSave(ref bool result)
        {
            result = true;
        }
        

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        #region -=== FillTable_Src ===-

        /// <summary>
        /// After Clear, the designer's row template and both fixed header rows are attached again,
        /// so the rebuilt grid keeps its layout.
        /// </summary>
        private void ClearGridFormat()
        {
            gridFormat.Clear();

            gridFormat.DataRowTemplate = this.gridFormat__data_template;
            gridFormat.FixedHeaderRows.Add(this.gridFormat__fixed_header_0);
            gridFormat.FixedHeaderRows.Add(this.gridFormat__header_0);
        }

        /// <summary>
        /// Captions come from the source's WordEnding forms: form 1 for the title column, and form
        /// 2 lower-cased inside the format caption. The mandatory column is typed bool so
        /// Grid_FormatCol_IsMandatoryVal_Press can cast its value back.
        /// </summary>
        private DataTable FillDataTableFormat()
        {
            DataTable dtTF = new DataTable("TableFormat");

            WordEnding wColTitle = m_Source.ColumnTitle;
            DataColumn dcColNum = new DataColumn("№");
            DataColumn dcColTitle = new DataColumn(wColTitle.GetWordEnding(1));
            DataColumn dcFormat = new DataColumn(string.Format("Формат {0}", wColTitle.GetWordEnding(2).ToLower()));
            DataColumn dcIsMandatory = new DataColumn("Обязательное поле", typeof(bool));


            dtTF.Columns.AddRange(
                new DataColumn[]{
                                    dcColNum,
                                    dcColTitle,
                                    dcFormat,
                                    dcIsMandatory
                                });

            FillDataTableCells(dtTF);

            return dtTF;
        }

        /// <summary>
        /// Rows are added only when the settings have no more columns than the preview table;
        /// otherwise the table stays empty and the format grid shows no rows. Row order equals
        /// m_Settings.columns order, which every index-based handler relies on. Numbering starts at
        /// 1, and an empty parser list is shown as FORMAT_NOT_SET.
        /// </summary>
        private void FillDataTableCells(DataTable dtTF)
        {
            int num = 1;
            if (m_Settings.columns.Count <= dtTablePreview.Columns.Count)
            {
                foreach (ColumnFormatBase column_format in this.m_Settings.columns)
                {
                    string format = column_format.BuildLineParserNames();
                    if (format == "") format = FORMAT_NOT_SET;

                    System.Data.DataRow dataRow = dtTF.NewRow();
                    dataRow[0] = num++;
                    dataRow[1] = column_format.Name;
                    dataRow[2] = format;
                    dataRow[3] = column_format.IsMandatory;
                    dtTF.Rows.Add(dataRow);
                }
            }
        }
        #endregion

        #region Event procs

        /// <summary>
        /// Cells 0 to 2 (number, title, format) open the parser menu on double-click, Enter or
        /// right-click. Cell 3 toggles the mandatory flag on click or Enter. The handlers go on the
        /// row template while InitData holds the grid between BeginInit and EndInit.
        /// </summary>
        private void SetProcs()
        {
            for (int i = 0; i < 3; i++)
            {
                Cell cell = this.gridFormat.DataRowTemplate.Cells[i];
                cell.DoubleClick += new EventHandler(Grid_FormatVal_DoubleClick);
                cell.KeyDown += new KeyEventHandler(Grid_FormatVal_KeyDown);
                cell.MouseDown += new MouseEventHandler(Grid_FormatVal_MouseDown);
            }

            Cell cellМandatory = this.gridFormat.DataRowTemplate.Cells[3];
            cellМandatory.Click += new EventHandler(Grid_FormatCol_IsMandatoryVal_Click);
            cellМandatory.KeyDown += new KeyEventHandler(Grid_FormatCol_IsMandatoryVal_KeyDown);
        }

        /// <summary>
        /// Three columns are fixed at 30, 120 and 110, and the rest, less 40, goes to the format
        /// column; a 600-pixel grid gives 600-30-120-110-40 = 300. Nothing changes while the grid
        /// is 300 or narrower or is not yet bound with four columns.
        /// </summary>
        private void panel1_Resize()
        {
            if (gridFormat.Width > 300 && gridFormat.Columns.Count == 4)
            {
                gridFormat.Columns[0].Width = 30;
                gridFormat.Columns[1].Width = 120;
                gridFormat.Columns[3].Width = 110;
                gridFormat.Columns[2].Width = gridFormat.Width - gridFormat.Columns[0].Width - gridFormat.Columns[1].Width - gridFormat.Columns[3].Width - 40;
            }
        }

        /// <summary>
        /// dtTableFormat is rebuilt on every load and bound through a view. The format cells are
        /// styled only after EndInit, once the data rows exist.
        /// </summary>
        private void InitData()
        {
            dtTableFormat = FillDataTableFormat();

            gridFormat.BeginInit();

            ClearGridFormat();

            gridFormat.DataSource = Utils.CreateDataView(dtTableFormat);

            panel1_Resize();

            SetProcs();

            gridFormat.EndInit();

            foreach (DataRow dataRow in gridFormat.DataRows)
            {
                CellFormatForColumnNumerInit((Cell)dataRow.Cells[2]);
            }
        }

        /// <summary>
        /// The placeholder is matched case-insensitively: an unset column shows italic green text,
        /// and a set one shows bold text in the default colour.
        /// </summary>
        private void CellFormatForColumnNumerInit(Cell cell)
        {
            FontStyle fontStyle;
            if (string.Compare(cell.Value.ToString(), FORMAT_NOT_SET, true) == 0)
            {
                fontStyle = FontStyle.Italic;
                cell.ForeColor = Color.Green;
            }
            else
            {
                fontStyle = FontStyle.Bold;
                cell.ResetForeColor();
            }
            cell.Font = new Font("Microsoft Sans Serif", 8.25f, fontStyle, GraphicsUnit.Point, (byte)204);
        }

        private void ClearTablePreview()
        {
            gridPreview.Clear();

            gridPreview.DataRowTemplate = this.gridPreview__data_template;
            gridPreview.FixedHeaderRows.Add(this.gridPreview__fixed_header_0);
            gridPreview.FixedHeaderRows.Add(this.gridPreview__header_0);
        }

        /// <summary>
        /// Rows before the first data line get the minimum auto-height; with first_line 3, rows 0
        /// and 1 are shrunk, and with first_line 1 or less none are.
        /// </summary>
        private void FillTable_Source_Down()
        {
            for (int index = 0; index < this.m_Settings.first_line - 1; ++index)
            {
                ((Xceed.Grid.Row)this.gridPreview.DataRows[index]).AutoHeightMode = Xceed.Grid.AutoHeightMode.Minimum;
            }
        }

        /// <summary>
        /// If the settings hold a column format named ВидКонтрагента, the type-column box is shown
        /// and ticked and the three name boxes are disabled; otherwise the box is hidden and
        /// unticked. The disabled state is set directly because assigning true to an already ticked
        /// box raises no CheckedChanged.
        /// </summary>
        private void ParseByTypeColumn()
        {
            if (m_Settings.FindColumnFormatByName("ВидКонтрагента") == null)
            {
                this.check_NP_ParseByTypeColumn.Checked = false;
                this.check_NP_ParseByTypeColumn.Visible = false;
                return;
            }

            this.check_NP_ParseByTypeColumn.Checked = true;
            this.check_NP_ParseByTypeColumn.Visible = true;

            this.check_NP_must_have_FIO_Enabled = false;
        }

        private bool check_NP_must_have_FIO_Enabled
        {
            set
            {
                check_NP_must_have_FirstName.Enabled = value;
                check_NP_must_have_LastName.Enabled = value;
                check_NP_must_have_MiddleName.Enabled = value;
            }
        }

        #region -=== FillTablePreview ===-

        /// <summary>
        /// Step_ChooseTable.FillDataTableForPreview fills a fresh table from the source. Binding
        /// follows the same BeginInit, Clear, bind, handlers, EndInit sequence as InitData.
        /// </summary>
        private void FillTable_Preview()
        {
            dtTablePreview = new DataTable("TablePreview");

            Step_ChooseTable.FillDataTableForPreview(m_Source, dtTablePreview);

            gridPreview.BeginInit();

            ClearTablePreview();

            gridPreview.DataSource = Utils.CreateDataView(dtTablePreview);

            SetProcs_Preview();

            gridPreview.EndInit();
        }

        /// <summary>
        /// Every template cell gets double-click, Enter and right-click handlers. These use the
        /// cell's column index, so preview column i maps to settings column i.
        /// </summary>
        private void SetProcs_Preview()
        {
            foreach (DataCell cell in gridPreview.DataRowTemplate.Cells)
            {
                cell.DoubleClick += new EventHandler(Grid_Preview_DoubleClick);
                cell.KeyDown += new KeyEventHandler(Grid_Preview_KeyDown);
                cell.MouseDown += new MouseEventHandler(Grid_Preview_MouseDown);
            }
        }

        #endregion

        /// <summary>
        /// Rebuilds one row's format text after its parser list changed. For each 'G' in
        /// ParsersAsString, that character position indexes the comma-split format, and the entry
        /// is wrapped as P_USER_PARSER plus the quoted name with line breaks stripped; entries
        /// after the first also get a leading line break. For example, ParsersAsString "AG" with
        /// format "X,Y" turns Y into a line break, P_USER_PARSER and "Y", then rejoins with commas.
        /// Without 'G' the text is stored as is. The cell style is refreshed in both cases.
        /// </summary>
        protected void UpdateColumnAfterChanging(int icol)
		{
            ColumnFormatBase column_format = (ColumnFormatBase)m_Settings.columns[icol];

            string format = column_format.BuildLineParserNames();
            if (format == "") format = FORMAT_NOT_SET;

            if (column_format.ParsersAsString.IndexOf("G") >= 0)
            {
                string[] values = format.Split(new char[] { ',', }, StringSplitOptions.RemoveEmptyEntries);
                int gIndex = column_format.ParsersAsString.IndexOf("G");

                while (gIndex > -1)
                {
                    if (gIndex == 0)
                    {
                        values[gIndex] = P_USER_PARSER + "\"" + values[gIndex].Replace("\r\n", string.Empty) + "\"";
                    }
                    else
                    {
                        values[gIndex] = "\r\n" + P_USER_PARSER + "\"" + values[gIndex].Replace("\r\n", string.Empty) + "\"";
                    }
                    gIndex = column_format.ParsersAsString.IndexOf("G", gIndex + 1);
                }

                dtTableFormat.Rows[icol][2] = string.Empty;

                foreach (string val in values)
                {
                    dtTableFormat.Rows[icol][2] += val + ",";
                }

                // The loop leaves a trailing comma, which is removed here; "X,Y," becomes "X,Y".
                StringBuilder resSb = new StringBuilder(dtTableFormat.Rows[icol][2].ToString());

                dtTableFormat.Rows[icol][2] = resSb.Remove(resSb.Length - 1, 1);
            }
            else
            {
                dtTableFormat.Rows[icol][2] = format;
            }

			Cell cell = (Cell)gridFormat.DataRows[icol].Cells[2];
            CellFormatForColumnNumerInit(cell);
        }

        /// <summary>
        /// Flips the flag read from the table row, stores it on the settings column and writes it
        /// back, so both hold the same value. iRow must index the same column in m_Settings.columns
        /// and dtTableFormat.
        /// </summary>
        private void Grid_FormatCol_IsMandatoryVal_Press(int iRow)
        {
            ColumnFormatBase container_column = (ColumnFormatBase)this.m_Settings.columns[iRow];
            container_column.IsMandatory = !(bool)dtTableFormat.Rows[iRow][3];
            dtTableFormat.Rows[iRow][3] = container_column.IsMandatory;
        }

        private void Grid_FormatCol_IsMandatoryVal_Click(object sender, EventArgs e)
        //Изменяем обязательность столбца
        {
            Grid_FormatCol_IsMandatoryVal_Press(((DataRow)((Cell)(DataCell)sender).ParentRow).Index);
        }

        private void Grid_FormatCol_IsMandatoryVal_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter reuses the click path, which ignores its EventArgs.
            if (e.KeyData == Keys.Return)
                Grid_FormatCol_IsMandatoryVal_Click(sender, null);
        }

        private void Grid_FormatVal_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter reuses the double-click path, which ignores its EventArgs.
            if (e.KeyData == Keys.Return)
                Grid_FormatVal_DoubleClick(sender, null);
        }

        private void Grid_FormatVal_DoubleClick(object sender, EventArgs e)
        {
            DataCell dataCell = (DataCell)sender;
            EditFormatsForColumnNumber(((DataRow)((Cell)dataCell).ParentRow).Index);
        }

        private void Grid_Preview_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyData == Keys.Return)
                Grid_Preview_DoubleClick(sender, null);
        }

        private void Grid_Preview_DoubleClick(object sender, EventArgs e)
        {
            DataCell dataCell = (DataCell)sender;
            // The preview column index doubles as the settings column index.
            EditFormatsForColumnNumber(dataCell.ParentColumn.Index);
        }

        private void Grid_Preview_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                Point point = new Point(e.X, e.Y);
                Cell parentCell = (Cell)sender;
                // Mouse coordinates are relative to the cell. Adding the cell's bounds gives a
                // point in the grid's coordinates, where the menu is placed.
                point.Offset(parentCell.Bounds.X, parentCell.Bounds.Y);
                RunContextMenuForColumnNumber((Control)this.gridPreview, parentCell.ParentColumn.Index, point);
            }
        }

        private void panel1_Resize(object sender, EventArgs e)
        {
            panel1_Resize();
        }

        #endregion

        #region -=== SelectColumn ===-

        /// <summary>
        /// Highlights column icol, scrolls it into view and makes it current, which raises
        /// gridPreview_CurrentColumnChanged; that handler acts only while the preview has focus.
        /// </summary>
        protected void gridPreviewSelectColumn(int icol)
        {
            SelectColumn(icol);
            Column column = (Column)this.gridPreview.Columns[icol];
            column.BringIntoView();
            this.gridPreview.CurrentColumn = column;
        }

        /// <summary>
        /// Rows before first_line are greyed as non-data lines. In the other rows, cells of column
        /// icol get the system highlight colours and all remaining cells are reset, which clears
        /// any earlier highlight.
        /// </summary>
        private void SelectColumn(int icol)
        {
            foreach (DataRow cells in (IEnumerable)this.gridPreview.DataRows)
            {
                foreach (DataCell cell in (IEnumerable)((Xceed.Grid.CellRow)cells).Cells)
                {
                    if (cells.Index < this.m_Settings.first_line)
                    {
                        cell.ForeColor = Color.Gray;
                    }
                    else if (cell.ParentColumn.Index == icol)
                    {
                        cell.BackColor = SystemColors.Highlight;
                        cell.ForeColor = SystemColors.HighlightText;
                    }
                    else
                    {
                        cell.ResetBackColor();
                        cell.ResetForeColor();
                    }
                }
            }
        }

        /// <summary>
        /// An index past the last row is ignored. The old selection is cleared so one row is
        /// selected, and setting CurrentRow raises gridFormat_CurrentRowChanged.
        /// </summary>
        protected void gridFormatSelectRow(int index)
        {
            if (gridFormat.DataRows.Count > index)
            {
                gridFormat.SelectedRows.Clear();
                DataRow drSelect = gridFormat.DataRows[index];
                drSelect.IsSelected = true;
                gridFormat.CurrentRow = (Row)drSelect;
                drSelect.BringIntoView();
            }
        }

        #endregion

        /// <summary>
        /// This acts only while the box is shown: ticking it disables the three name boxes, and
        /// unticking enables them.
        /// </summary>
        private void check_NP_ParseByTypeColumn_CheckedChanged(object sender, EventArgs e)
        {
            if (this.check_NP_ParseByTypeColumn.Visible)
            {
                this.check_NP_must_have_FIO_Enabled = !this.check_NP_ParseByTypeColumn.Checked;
            }
        }

        /// <summary>
        /// Syncs the preview only while the format grid has focus. The CurrentRow changes made by
        /// gridFormatSelectRow from the preview or the menu therefore start no second sync.
        /// </summary>
        private void gridFormat_CurrentRowChanged(object sender, EventArgs e)
        {
            DataRow row = (DataRow)((GridControl)sender).CurrentRow;
            if (gridFormat.Focused && row != null)
            {
                gridPreviewSelectColumn(row.Index);
            }
        }

        /// <summary>
        /// Selects the matching format row and highlights the column; the Focused check mirrors
        /// gridFormat_CurrentRowChanged.
        /// </summary>
        private void gridPreview_CurrentColumnChanged(object sender, EventArgs e)
        {
            Column column = ((GridControl)sender).CurrentColumn;
            if (gridPreview.Focused && column != null)
            {
                gridFormatSelectRow(column.Index);
                gridPreviewSelectColumn(column.Index);
            }
        }

        #region -=== Context Menu ===-

        private void Grid_FormatVal_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                Point point = new Point(e.X, e.Y);
                Cell parentCell = (Cell)sender;
                point.Offset(parentCell.Bounds.X, parentCell.Bounds.Y);
                // Same coordinate shift as the preview handler, but the menu is anchored to
                // gridFormat and the column comes from the row index.
                RunContextMenuForColumnNumber((Control)this.gridFormat, ((DataRow)((Cell)parentCell).ParentRow).Index, point);
            }
        }

        /// <summary>
        /// The base opens the parser menu at the cursor; a derived step can replace the editing
        /// action.
        /// </summary>
        protected virtual void EditFormatsForColumnNumber(int icol)
        {
            this.RunContextMenuForColumnNumber(icol);
        }

        /// <summary>
        /// Used by double-click and Enter, which carry no mouse point. The screen cursor position
        /// is converted to gridFormat client coordinates, and the menu is shown over gridFormat.
        /// </summary>
        protected void RunContextMenuForColumnNumber(int icol)
        {
            Point point = new Point(Control.MousePosition.X, Control.MousePosition.Y);
            point = this.gridFormat.PointToClient(point);
            this.RunContextMenuForColumnNumber((Control)this.gridFormat, icol, point);
        }

        /// <summary>
        /// Selects the column in both grids first, which also sets gridFormat.CurrentRow for
        /// mitem_Select to read later. Ungrouped parsers become top-level items and each group
        /// becomes a submenu. An item is ticked when the column's list already holds that parser.
        /// The menu is raised 30 pixels above the point.
        /// </summary>
        protected virtual void RunContextMenuForColumnNumber(
          Control ctrl, int icol, Point pos)
        {
            ColumnFormatBase column = (ColumnFormatBase)this.m_Settings.columns[icol];
            this.gridFormatSelectRow(icol);
            this.gridPreviewSelectColumn(icol);
            ContextMenu contextMenu = new ContextMenu();
            foreach (ICellParser parser in this.PredefinedIns.TableParsers.Parsers)
                contextMenu.MenuItems.Add(this.CreateMenuItem(parser, column.Parsers));
            foreach (GroupParsers group in this.PredefinedIns.TableParsers.GroupParsers)
            {
                MenuItem mitemRoot = new MenuItem(group.Name);
                contextMenu.MenuItems.Add(mitemRoot);
                foreach (ICellParser parser in group.Parsers)
                    mitemRoot.MenuItems.Add(this.CreateMenuItem(parser, column.Parsers));
            }
            pos.Y = pos.Y - 30;
            contextMenu.Show(ctrl, pos);
        }

        /// <summary>
        /// Returns a new list of the parsers whose runtime type is CustomFieldFormatBase or derives
        /// from it; empty or unmatched input gives an empty list. An element that isn't an
        /// ICellParser makes the foreach cast throw.
        /// </summary>
        public static IList<ICellParser> GetCustomFields(
          IList parsers)
        {
            IList<ICellParser> list = (IList<ICellParser>)new List<ICellParser>();
            foreach (ICellParser parser in (IEnumerable)parsers)
            {
                if (typeof(CustomFieldFormatBase).IsAssignableFrom(parser.GetType()))
                    list.Add(parser);
            }
            return list;
        }

        /// <summary>
        /// Empty event handler in the base, for derived steps to override.
        /// </summary>
        protected virtual void ShowCustomFieldForm(object o, EventArgs e)
        {
        }

        /// <summary>
        /// Every item shares mitem_Select, which finds the parser again from the item text.
        /// </summary>
        protected virtual MenuItem CreateMenuItem(
          ICellParser parser, ArrayList parsers)
        {
            MenuItem mitem = new MenuItem(parser.Name)
            {
                Checked = parsers.Contains(parser)
            };
            mitem.Click += new EventHandler(this.mitem_Select);
            return mitem;
        }

        /// <summary>
        /// The column comes from gridFormat's current row, set when the menu opened, and the parser
        /// is found by the clicked item's text. That parser is removed from the column's list if
        /// present, otherwise appended at the end. The row's format text is then rebuilt.
        /// </summary>
        protected virtual void mitem_Select(object sender, EventArgs e)
        {
            string text = ((MenuItem)sender).Text;
            int index = ((DataRow)gridFormat.CurrentRow).Index;
            ArrayList parsers = ((ColumnFormatBase)this.m_Settings.columns[index]).Parsers;
            ICellParser cellParser = PredefinedIns.TableParsers.FindParserByName(text);
            if (parsers.Contains(cellParser))
                parsers.Remove(cellParser);
            else
                parsers.Add(cellParser);
            
            UpdateColumnAfterChanging(index);
        }

        #endregion

        /// <summary>
        /// Appends every element of arr to newArr without clearing newArr first. Each element is
        /// cast to ICellParser, so any other element type throws.
        /// </summary>
        protected void CopyArrayList(ArrayList arr, ArrayList newArr)
        {
            foreach (ICellParser obj in arr)
                newArr.Add(obj);
        }

        /// <summary>
        /// True when no parser has this Name; an empty list gives true.
        /// </summary>
        protected bool NotContainsName(ArrayList parsers, string name)
        {
            foreach (object obj in parsers)
            {
                if (((ICellParser)obj).Name == name)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// The same test on Type; an empty list gives true.
        /// </summary>
        protected bool NotContainsType(ArrayList parsers, string type)
        {
            foreach (object obj in parsers)
            {
                if (((ICellParser)obj).Type == type)
                    return false;
            }
            return true;
        }

        protected void DeleteType(ArrayList parsers, string type)
        {
            bool flag = false;
            foreach (object obj in parsers)
            {
                if (((ICellParser)obj).Type == type)
                {
                    break;
                }
            }
            if (flag)
                return;
            // Matches are gathered in a separate list and removed through DeleteParser, because
            // removing from an ArrayList while enumerating it throws.
            ArrayList deleteParsers = new ArrayList();
            foreach (ICellParser parser in parsers)
            {
                if (parser.Type == type)
                    deleteParsers.Add(parser);
            }
            this.DeleteParser(deleteParsers, parsers);
        }

        /// <summary>
        /// ArrayList.Remove drops only the first equal element and ignores one that is absent.
        /// </summary>
        protected void DeleteParser(ArrayList deleteParsers, ArrayList parsers)
        {
            foreach (ICellParser parser in deleteParsers)
                parsers.Remove(parser);
        }

        #region -=== lnk_Save_clicked ===-

        /// <summary>
        /// Asks for a target file, starting in the executable's folder, and writes the settings
        /// with m_Settings.Save. A failure is logged and shown to the user, not rethrown;
        /// cancelling the dialog writes nothing.
        /// </summary>
        void lnkSaveSettings_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (var dlg = new SaveFileDialog())
            {
                dlg.DefaultExt = ".import.settings.xml";
                dlg.Filter = "Настройки импорта контрагентов|*.import.settings.xml|Все файлы|*.*";
                dlg.InitialDirectory = Path.GetDirectoryName(Application.ExecutablePath);
                dlg.Title = "Сохранить настройки импорта контрагентов в файл";
                dlg.RestoreDirectory = true;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    string sFileName = dlg.FileName;
                    try
                    {
                        m_Settings.Save(sFileName);
                    }
                    catch (Exception exc)
                    {
                        string errmsg = string.Format("Не могу записать настройки импорта контрагентов в файл\r\n{0}", sFileName);

                        log.Error(errmsg, exc);

                        OBVEVO.Common.Alert.Error(this, errmsg, exc);
                    }
                }
            }
        }

        #endregion -=== lnk_Save_clicked ===-
    }
}
