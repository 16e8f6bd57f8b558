/*
 * Shows the fields of two conflicting objects in a grid with name, new, old, pointer and merged
 * columns, styles them for the current decision, and lets the user choose merged values by
 * clicking. SetData only stores the wrapper, the settings and the decision, so UpdateGrid must
 * follow it. UpdateGrid copies the visibility filters into the wrapper, rebinds the grid to its
 * field list, adds the pointer column, orders and hides columns, attaches click handlers, sizes
 * the columns, then applies colors and fonts. Grid rows are matched to list entries by index
 * throughout. Clicks and the edit link change the merged value or open ValueResolver, then restyle
 * the grid without rebinding it.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;

namespace GALRIRIX.Merger
{
    [DesignerCategory("UserControl")]
    public class FieldTable : System.Windows.Forms.UserControl
    {
        //объекты
        public Xceed.Grid.GridControl grid;
        protected Xceed.Grid.DataRow dataRowTemplate;
        protected Xceed.Grid.VisualGridElementStyle dataRowStyle;


        protected Xceed.Grid.ColumnManagerRow columnManagerRow;
        protected System.Windows.Forms.LinkLabel linkEdit;
        protected System.Windows.Forms.LinkLabel linkDefaultMerge;


        /// <summary>
        /// Fixed at the last SetData. It decides column visibility, the colorer, the fonts and
        /// whether cells react to clicks.
        /// </summary>
        protected ConflictDecision m_Decision;

        //настройки
        protected IViewFieldsSettings m_Settings;


        /// <summary>
        /// Three fonts shared by every instance are built once; cells switch among them to show
        /// each row's state.
        /// </summary>
        private static System.Drawing.Font font = CreateFontByFontStyle(System.Drawing.FontStyle.Regular);
        private static System.Drawing.Font boldFont = CreateFontByFontStyle(FontStyle.Bold);
        private static System.Drawing.Font italicFont = CreateFontByFontStyle(FontStyle.Italic);

        protected static Font CreateFontByFontStyle(FontStyle style)
        {
            return new System.Drawing.Font("Microsoft Sans Serif",
                8.25F,
                style,
                System.Drawing.GraphicsUnit.Point,
                204);
        }

        const string oldFieldName = "Old";
        const string newFieldName = "New";
        const string mergedFieldName = "Merged";
        const string pointerColumnName = "pointer";
        public const string colOldTitle = "Старое значение";
        public const string colNewTitle = "Новое значение";
        public const string colMergedTitle = "Оставить значение";

        /// <summary>
        /// The last known grid width; grid_SizeChanged spreads the difference from this value over
        /// the text columns.
        /// </summary>
        protected int CurrTableWidth = 0;
        public bool ShowNewColumn
        {
            get { return m_Settings.ShowNewColumn; }
        }
        protected System.ComponentModel.Container components = null;
        public ObjectValuesWithFilteredFields m_Fields = null;

        public FieldTable()
        {
            Xceed.Grid.Licenser.LicenseKey = "XCEED-GRID-LICENSE-KEY";
            InitializeComponent();
            // Seeded from the designer size so the first resize is measured against it.
            CurrTableWidth = grid.Size.Width;
        }
        /// <summary>
        /// Stores the values without redrawing; the caller must then call UpdateGrid, as
        /// ConflictUC.SetData does.
        /// </summary>
        public virtual void SetData(ObjectValuesWithFilteredFields fields, IViewFieldsSettings settings, ConflictDecision decision)
        {
            m_Settings = settings;
            m_Fields = fields;
            m_Decision = decision;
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
            base.Dispose(disposing);
        }


        protected void InitializeComponent()
        {
            this.grid = new Xceed.Grid.GridControl();
            this.dataRowTemplate = new Xceed.Grid.DataRow();
            this.dataRowStyle = new Xceed.Grid.VisualGridElementStyle();
            this.columnManagerRow = new Xceed.Grid.ColumnManagerRow();
            this.linkEdit = new System.Windows.Forms.LinkLabel();
            this.linkDefaultMerge = new System.Windows.Forms.LinkLabel();
            ((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit();
            this.SuspendLayout();
            // 
            // grid
            // 
            this.grid.AllowCellNavigation = true;
            this.grid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.grid.CanSelect = false;
            this.grid.Cursor = System.Windows.Forms.Cursors.Hand;
            this.grid.DataRowTemplate = this.dataRowTemplate;
            this.grid.DataRowTemplateStyles.Add(this.dataRowStyle);
            this.grid.FixedHeaderRows.Add(this.columnManagerRow);
            this.grid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.grid.GridLineColor = System.Drawing.SystemColors.ControlText;
            this.grid.HideSelection = true;
            this.grid.Location = new System.Drawing.Point(0, 0);
            this.grid.Name = "grid";
            this.grid.ReadOnly = false;
            this.grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.grid.ShowFocusRectangle = true;
            this.grid.Size = new System.Drawing.Size(272, 120);
            this.grid.TabIndex = 17;
            this.grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            this.grid.SizeChanged += new System.EventHandler(this.grid_SizeChanged);
            // 
            // dataRowTemplate
            // 
            this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent;
            // 
            // linkEdit
            // 
            this.linkEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.linkEdit.AutoSize = true;
            this.linkEdit.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkEdit.Location = new System.Drawing.Point(176, 128);
            this.linkEdit.Name = "linkEdit";
            this.linkEdit.Size = new System.Drawing.Size(91, 16);
            this.linkEdit.TabIndex = 18;
            this.linkEdit.TabStop = true;
            this.linkEdit.Text = "Редактировать…";
            this.linkEdit.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.linkEdit.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkEdit_LinkClicked);
            // 
            // linkDefaultMerge
            // 
            this.linkDefaultMerge.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.linkDefaultMerge.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.linkDefaultMerge.Location = new System.Drawing.Point(8, 128);
            this.linkDefaultMerge.Name = "linkDefaultMerge";
            this.linkDefaultMerge.Size = new System.Drawing.Size(160, 16);
            this.linkDefaultMerge.TabIndex = 19;
            this.linkDefaultMerge.TabStop = true;
            this.linkDefaultMerge.Text = "Заполнить всё по умолчанию";
            this.linkDefaultMerge.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkDefaultMerge_LinkClicked);
            // 
            // FieldTable
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(272, 152);
            this.Controls.Add(this.linkDefaultMerge);
            this.Controls.Add(this.linkEdit);
            this.Controls.Add(this.grid);
            this.Name = "FieldTable";
            this.Size = new System.Drawing.Size(272, 152);
            ((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit();
            this.ResumeLayout(false);

        }
        /// <summary>
        /// Sets regular fonts first, then adjusts them in merge mode only. A key row that may not
        /// be edited is all italic. Otherwise, when old and new differ, the one equal to the merged
        /// value is bold: with old "A", new "B" and merged "B", only the New cell is bold.
        /// </summary>
        protected void SetFontsForRow(int iRow)
        {
            Xceed.Grid.DataRow dr = grid.DataRows[iRow];
            Font fontForRow = font;


            //тот или иной элемент выделен жирным

            dr.Cells[newFieldName].Font = fontForRow;
            dr.Cells[oldFieldName].Font = fontForRow;
            if (m_Decision == ConflictDecision.Merge)
            {
                FieldValues fv = (FieldValues)m_Fields.Fields[dr.Index];
                bool isKeyFieldWithoutEdit =fv.IsKeyField() && !m_Settings.EditKeyFields;
                if (isKeyFieldWithoutEdit)
                {
                    dr.Cells[mergedFieldName].Font = italicFont;
                    dr.Cells[newFieldName].Font = italicFont;
                    dr.Cells[oldFieldName].Font = italicFont;
                }
                else
                {
                    // When old equals new, neither is bold, since choosing either gives the same
                    // result.
                    if (fv.Old != fv.New)
                    {
                        if (fv.Merged == fv.Old)
                            dr.Cells[oldFieldName].Font = boldFont;
                        if (fv.Merged == fv.New)
                            dr.Cells[newFieldName].Font = boldFont;
                    }
                }
                
                    
            }

        }
        /// <summary>
        /// The modal dialog edits the row object itself; callers refresh and restyle afterwards.
        /// </summary>
        protected void ResolveValues(FieldValues row)
        {
            ValueResolver rr = new ValueResolver(row);
            rr.ShowDialog(this);

        }
        public void UpdateGrid()
        {
            // The four filter flags are set on the wrapper before its Fields list is read for
            // binding.
            m_Fields.m_ShowOldEmpty = m_Settings.ShowInfill;
            m_Fields.m_ShowNewEmpty = m_Settings.ShowAbsent;
            m_Fields.m_ShowBothEmpty = m_Settings.ShowEmpty;
            m_Fields.m_ShowBothEqual = m_Settings.ShowEqual;
            // Columns are cleared and the source reset to null before binding, so the grid builds
            // its columns again from the list. The pointer column is added after binding because
            // it has no data field.
            grid.GroupTemplates.Clear();
            grid.Columns.Clear();
            grid.DataRows.Clear();
            grid.DataSource = null;
            grid.DataSource = m_Fields.Fields;
            InitPointerColumn();
            
            // Visibility is set before widths because AdjustColumnWidths shares space only among
            // visible columns; colors and fonts come last, once the cells exist.
            SetColumnPosition();
            SetEventHandlersForCells();
            grid.Refresh();
            AdjustColumnWidths();
            SetColorAndFontForGrid();

        }
        /// <summary>
        /// Columns are placed by field name; any column not named here is hidden.
        /// </summary>
        void SetColumnPosition()
        {
            foreach (Xceed.Grid.Column  col in grid.Columns)
            {
                switch (col.FieldName)
                {
                    case "Name":
                        col.VisibleIndex = 0;
                        col.Title = "Поле";
                        break;
                    case newFieldName:

                        col.VisibleIndex = 1;
                        col.Visible = ShowNewColumn;
                        col.Title = colNewTitle;
                        break;
                    case oldFieldName:
                        col.Title = colOldTitle;
                        col.VisibleIndex = 2;
                        break;
                    case pointerColumnName:
                        col.VisibleIndex = 3;
                        // The pointer and merged columns appear only in merge mode.
                        col.Visible = m_Decision == ConflictDecision.Merge;
                        break;
                    case mergedFieldName:
                        col.VisibleIndex = 4;
                        col.Visible = m_Decision == ConflictDecision.Merge;
                        col.Title = (m_Decision == ConflictDecision.Add) ? "Новый объект" : colMergedTitle;
                        break;
                    default:
                        col.Visible = false;
                        break;

                }
            }
        }



        /// <summary>
        /// The column is added only if it is absent. Each row gets a pointer glyph unless both old
        /// and new are empty, in which case its cell is empty. The loop expects one grid row for
        /// each list entry, in the same order.
        /// </summary>
        protected void InitPointerColumn() 
        {
            string strPointer=Convert.ToChar(8594).ToString();

            if (grid.Columns[pointerColumnName] == null)
            {
                Xceed.Grid.Column column = new Xceed.Grid.Column(pointerColumnName);
                grid.Columns.Add(column);
            }
            for (int i = 0; i < m_Fields.Fields.Count; ++i)
            {
                Xceed.Grid.DataRow r = grid.DataRows[i];
                var c = r.Cells[pointerColumnName];
                c.Font = new Font("Times New Roman", 8.25F);
                FieldValues fv = (FieldValues)m_Fields.Fields[i];
                c.Value = (fv.Old == "" && fv.New == "") ? "" : strPointer;
				r.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
            }
			grid.Columns[pointerColumnName].Title = "";
        }

        /// <summary>
        /// The pointer column is fixed at 20 and the name column fits its content. What remains
        /// after the row selector and a 23-pixel margin is split evenly among the visible text
        /// columns. For example, grid 400, name 80, pointer 20, selector 12: 400−80−20−12−23 = 265,
        /// so three columns get 88 each. If the share is zero or less, widths stay as they are.
        /// </summary>
        protected virtual void AdjustColumnWidths()
        {
            Xceed.Grid.Column columnPointer = grid.Columns[pointerColumnName];
            columnPointer.Width = 20;
			Xceed.Grid.Column colName=grid.Columns["Name"];
			colName.Width=colName.GetFittedWidth();
            
            ArrayList visibleColumns = GetVisibleColumns();
            int gridWidth = grid.Width;
            int restWidth = gridWidth - colName.Width - (columnPointer.Visible ? columnPointer.Width : 0)-grid.RowSelectorPane.Width-23;
			int widthPerOtherColumn=restWidth/visibleColumns.Count;
			if(widthPerOtherColumn>0)
				foreach(Xceed.Grid.Column col in visibleColumns)
				{
					col.Width=widthPerOtherColumn;
				}
        }
        private void CheckForVisibleColumn(string columnName, ArrayList columns)
        {
            Xceed.Grid.Column col = grid.Columns[columnName];
            if (col != null && col.Visible)
                columns.Add(col);

        }
        /// <summary>
        /// Only old, new and merged are collected, so the name and pointer columns keep their own
        /// widths when the grid is sized or resized.
        /// </summary>
        private ArrayList GetVisibleColumns()
        {
            ArrayList columnWithText = new ArrayList();
            CheckForVisibleColumn(oldFieldName, columnWithText);
            CheckForVisibleColumn(newFieldName, columnWithText);
            CheckForVisibleColumn(mergedFieldName, columnWithText);

            return columnWithText;
        }

        /// <summary>
        /// Only merge mode reacts to clicks. Handlers are attached to the cells created by each
        /// rebind.
        /// </summary>
        protected virtual void SetEventHandlersForCells()
        {
            if (m_Decision == ConflictDecision.Merge)
                foreach (Xceed.Grid.DataRow r in grid.DataRows)
                    foreach (Xceed.Grid.Cell c in r.Cells)
                        c.Click += new EventHandler(CellDoubleClick);
        }

        public void SetColorAndFontForGrid()
        {
            // Each row gets colors from the colorer, matched by index. Fonts follow in a second
            // pass.
            IFieldsColorer colorer = ColorMode();
            for (int i = 0; i < m_Fields.Fields.Count; ++i)
            {
                FieldValues fv = (FieldValues)m_Fields.Fields[i];
                Xceed.Grid.DataRow dr = grid.DataRows[i];
                dr.Cells["Name"].BackColor = colorer.NameColor(fv);
                dr.Cells["Old"].ForeColor = colorer.OldColor(fv);
                dr.Cells["New"].ForeColor = colorer.NewColor(fv);
                dr.Cells[pointerColumnName].ForeColor = colorer.PointerColor(fv);
                dr.Cells["Merged"].ForeColor = colorer.MergedColor(fv);
            }
            for (int i = 0; i < grid.DataRows.Count; i++)
            {
                SetFontsForRow(i);
            }
        }

        /// <summary>
        /// Merge uses one of two colorers, depending on whether key fields may be edited; add and
        /// ignore each have their own.
        /// </summary>
        protected virtual IFieldsColorer ColorMode()
        {
            IFieldsColorer colorer;
            if (m_Decision == ConflictDecision.Merge)
            {
                if (m_Settings.EditKeyFields)
                    colorer = new MergeTableRowColorer();
                else
                    colorer = new ColorForKeyFieldsWithoutEdit();
            }
            else if (m_Decision == ConflictDecision.Add)
                colorer = new AddPathResultColorer();
            else
                colorer = new IgnorePathResultColorer();

            return colorer;
        }


        /// <summary>
        /// Uses the grid's current cell rather than the sender, and tells columns apart by the
        /// cell's AccessibleName. A key row that may not be edited, outside add mode, only opens
        /// the resolver from the merged cell. Any other row copies new or old into merged when that
        /// cell is clicked: old "A", new "B", clicking New sets merged to "B". Clicking merged
        /// opens the dialog.
        /// </summary>
        protected virtual void CellDoubleClick(object sender, EventArgs e)
        {
            Xceed.Grid.Cell currCell = grid.CurrentCell;
            Xceed.Grid.DataRow currentRow = (Xceed.Grid.DataRow)currCell.ParentRow;
            FieldValues currentItem = (FieldValues)m_Fields.Fields[currentRow.Index];
            string currentCellName = currCell.AccessibleName;
            if (currentItem.IsKeyField() && !m_Settings.EditKeyFields && m_Decision != ConflictDecision.Add)
            {
                if (currentCellName == mergedFieldName)
                    ResolveValues(currentItem);
            }
            else
            {
                switch (currentCellName)
                {
                    case mergedFieldName: ResolveValues(currentItem); break;
                    case newFieldName: currentItem.Merged = currentItem.New; break;
                    case oldFieldName: currentItem.Merged = currentItem.Old; break;
                }
            }
            // Refreshes and restyles without rebinding, so the rows and their click handlers stay
            // in place.
            grid.Refresh();
            SetColorAndFontForGrid();
        }
        
        protected virtual void linkDefaultMerge_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Fills in the default merged values, then does a full rebuild so the pointer,
            // visibility and styling match.
            m_Fields.DefaultMerge();
            UpdateGrid();
        }

        protected virtual void linkEdit_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Xceed.Grid.Cell currCell = grid.CurrentCell;
            // Nothing is done when no cell is current.
            if (currCell == null) return;
            Xceed.Grid.DataRow currentRow = (Xceed.Grid.DataRow)currCell.ParentRow;
            FieldValues currentItem = (FieldValues)m_Fields.Fields[currentRow.Index];
            ResolveValues(currentItem);
            grid.Refresh();
            SetColorAndFontForGrid();
        }

        /// <summary>
        /// Spreads the width change evenly over the visible text columns. For example, from 272 to
        /// 332 with three columns, each grows by 20. Integer division drops the remainder, so a
        /// change of 10 adds 3 to each. A column whose new width would be negative keeps its width.
        /// </summary>
        protected virtual void grid_SizeChanged(object sender, EventArgs e)
        {
            int width = grid.Width;
            int difWidth = width - CurrTableWidth;
            ArrayList columnWithText = GetVisibleColumns();
            if (columnWithText.Count != 0)
            {
                int TabWidth = difWidth / columnWithText.Count;
                foreach (Xceed.Grid.Column currColumn in columnWithText)
                {
                    int newW = currColumn.Width + TabWidth;
                    if (newW >= 0)
                    {
                        if (currColumn.Visible)
                            currColumn.Width = newW;
                    }
                }
            }
            // Stored even when no column changed, so the next resize is measured from the actual
            // width.
            CurrTableWidth = width;
        }
    }
}
