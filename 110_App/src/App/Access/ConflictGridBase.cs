/*
 * A user control that lists Candidate items from a FilteredSource in an Xceed grid, one row per
 * item, and lets the user choose which value each item's right value takes. Bind stores the
 * source, the option flags and the ItemKind mode, and has to run before Reload. Reload copies
 * option flags into the source's filters, rebinds the grid to GetItems, adds the arrow column,
 * orders and hides columns, hooks cell clicks, sizes columns and then paints colors and fonts.
 * Grid rows and source items are matched by index throughout. Cell clicks and the two links change
 * a candidate or open PromptDialog, and then repaint through RefreshColors.
 */
namespace App.Access {
    using App.Adapters2;
    using App.Forms3;
    using App.Resources;

    using System.Collections.Generic;

    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using Xceed.Grid;

    /// <summary>
    /// Базовый класс для контролов сравнения старого и нового значения поля модели
    /// </summary>
    [DesignerCategory("UserControl")]
    public class ConflictGridBase : UserControl {
        #region fields

        protected System.ComponentModel.Container Components = null;
        public Xceed.Grid.GridControl Grid;
        protected Xceed.Grid.DataRow RowTemplate;
        protected Xceed.Grid.VisualGridElementStyle RowStyle;
        protected Xceed.Grid.ColumnManagerRow HeaderRow;
        protected LinkLabel MergeLink;
        protected LinkLabel KeepLink;
        protected ItemKind Mode;
        protected IFlagSet Options;
        public FilteredSource Document;
        protected int LastWidth;

        /// <summary>
        /// Created once and shared by every instance; ApplyRowFont assigns these same Font objects
        /// to cells instead of creating new ones per row.
        /// </summary>
        private static Font BoldFont = CreateFont(FontStyle.Bold);
        private static Font ItalicFont = CreateFont(FontStyle.Italic);
        private static Font RegularFont = CreateFont(FontStyle.Regular);

        private const string OldColumnName = "Old";
        private const string NewColumnName = "New";
        private const string MergedColumnName = "Merged";
        private const string PointerColumnName = "pointer";

        public const string OldValueText = "Старое значение";
        public const string NewValueText = "Новое значение";
        public const string KeepValueText = "Оставить значение";

        #endregion
        #region properties
        
        /// <summary>
        /// Option6 of the bound options decides whether ConfigureColumns shows the Bdc column, so
        /// Bind must have run before this is read.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        
        public bool ShowKeepColumn() {
            return Options.Option6();
        }

        #endregion
        #region methods

        /// <summary>
        /// Builds an 8.25-point font in the StringTable.lX face with the given style; the three
        /// shared static fonts come from here.
        /// </summary>
        protected static Font CreateFont(FontStyle style) {
            return new Font(StringTable.lX(), 8.25f, style, GraphicsUnit.Point, (byte)204);
        }

        public ConflictGridBase()
        {
            // The license key is set before InitializeComponent creates the Xceed grid.
            Licenser.LicenseKey = StringTable.kc();
            this.InitializeComponent();

            // Records the grid's starting width so that OnGridSizeChanged can compute its first
            // width change against it.
            LastWidth = this.Grid.Size.Width;
        }

		/// <summary>
		/// Инициализация методом сравнения и моделями
		/// </summary>
        public virtual void Bind(FilteredSource source, IFlagSet options, ItemKind mode) {
            // Nothing is redrawn here; Reload dereferences Options and Document, so callers must
            // call Bind first and then Reload.
            Options = options;
            Document = source;
            Mode = mode;
        }

        protected override void Dispose(bool disposing) {
            if (disposing && Components != null) {
                Components.Dispose();
            }
            base.Dispose(disposing);
        }

        protected void InitializeComponent() {
            Grid = new GridControl();
            RowTemplate = new Xceed.Grid.DataRow();
            RowStyle = new VisualGridElementStyle();
            HeaderRow = new ColumnManagerRow();
            MergeLink = new LinkLabel();
            KeepLink = new LinkLabel();

            #region Begin Init

            ((System.ComponentModel.ISupportInitialize)(this.Grid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RowTemplate)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.HeaderRow)).BeginInit();
            this.SuspendLayout();
            
            #endregion

            #region Grid

            this.Grid.AllowCellNavigation = true;
            this.Grid.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom)
                | AnchorStyles.Left)
                | AnchorStyles.Right;
            this.Grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Grid.CanSelect = false;
            this.Grid.Cursor = Cursors.Hand;
            this.Grid.DataRowTemplate = this.RowTemplate;
            this.Grid.DataRowTemplateStyles.Add(this.RowStyle);
            this.Grid.FixedHeaderRows.Add(this.HeaderRow);
            this.Grid.Font = new Font(StringTable.lX(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.Grid.GridLineColor = SystemColors.ControlText;
            this.Grid.HideSelection = true;
            this.Grid.Location = new Point(0, 0);
            this.Grid.Name = StringTable.Bsw();
            this.Grid.ReadOnly = false;
            this.Grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.Grid.ShowFocusRectangle = true;
            this.Grid.Size = new Size(272, 120);
            this.Grid.TabIndex = 17;
            this.Grid.Trimming = StringTrimming.EllipsisCharacter;
            this.Grid.SizeChanged += new EventHandler(this.OnGridSizeChanged);

            #endregion
            #region RowTemplate

            ((Row)this.RowTemplate).AutoHeightMode = AutoHeightMode.NoMultipleLines;

            #endregion

            #region MergeLink

            this.MergeLink.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            this.MergeLink.AutoSize = true;
            this.MergeLink.FlatStyle = FlatStyle.System;
            this.MergeLink.Location = new Point(176, 128);
            this.MergeLink.Name = StringTable.BVK();
            this.MergeLink.Size = new Size(91, 16);
            this.MergeLink.TabIndex = 18;
            this.MergeLink.TabStop = true;
            this.MergeLink.Text = StringTable.BVk();
            this.MergeLink.TextAlign = ContentAlignment.TopRight;
            this.MergeLink.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnMergeLinkClicked);

            #endregion
            #region KeepLink

            this.KeepLink.Anchor = ((AnchorStyles.Bottom | AnchorStyles.Right));
            this.KeepLink.FlatStyle = FlatStyle.System;
            this.KeepLink.Location = new Point(8, 128);
            this.KeepLink.Name = StringTable.BVL();
            this.KeepLink.Size = new Size(160, 16);
            this.KeepLink.TabIndex = 19;
            this.KeepLink.TabStop = true;
            this.KeepLink.Text = StringTable.BVl();
            this.KeepLink.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnKeepLinkClicked);

            #endregion

            #region ConflictGridBase

            this.AutoScroll = true;
            this.AutoScrollMinSize = new Size(272, 152);
            this.Controls.Add(this.KeepLink);
            this.Controls.Add(this.MergeLink);
            this.Controls.Add(this.Grid);
            this.Name = StringTable.BVM();
            this.Size = new Size(272, 152);

            #endregion
            
            #region End Init

            ((System.ComponentModel.ISupportInitialize)(this.Grid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RowTemplate)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.HeaderRow)).EndInit();
            
            this.ResumeLayout(false);
            
            #endregion
        }

		/// <summary>
		/// Выделить измененные ячейки
		/// </summary>
        protected void ApplyRowFont(int rowIndex) {
            // Bdc and BVm are reset to the regular font first, so bold or italics from an earlier
            // pass go away once the candidate changes; emphasis is then applied only in mode A.
            Xceed.Grid.DataRow row = this.Grid.DataRows[rowIndex];
            Font font = ConflictGridBase.RegularFont;
            row.Cells[StringTable.Bdc()].Font = font;
            row.Cells[StringTable.BVm()].Font = font;
            if (Mode == ItemKind.A) {
                // The row's index selects the candidate, so grid rows and source items have to
                // stay in the same order.
                Candidate candidate = (Candidate)this.Document.GetItems()[row.Index];
                // A conflicting candidate while IsVisible is false gets italics in the three value
                // cells and no bold.
                if (candidate.HasConflict() && !this.Options.IsVisible()) {
                    row.Cells[StringTable.BVN()].Font = ConflictGridBase.ItalicFont;
                    row.Cells[StringTable.Bdc()].Font = ConflictGridBase.ItalicFont;
                    row.Cells[StringTable.BVm()].Font = ConflictGridBase.ItalicFont;
                    return;
                }
                // Bold shows which side the right value was taken from, and only when key and left
                // differ; for example, with key 5 and left 3, a right value of 5 bolds BVm, 3
                // bolds Bdc, and 7 bolds neither.
                if (candidate.KeyValue() != candidate.LeftValue()) {
                    if (candidate.RightValue() == candidate.KeyValue())
                        row.Cells[StringTable.BVm()].Font = ConflictGridBase.BoldFont;
                    if (candidate.RightValue() == candidate.LeftValue())
                        row.Cells[StringTable.Bdc()].Font = ConflictGridBase.BoldFont;
                }
            }
        }

		/// <summary>
		/// Отобразить форму со сравнением текстовых значений
		/// </summary>
        protected void ShowDetails(Candidate candidate) {
            // Shows PromptDialog modally with this control as its owner; callers refresh the grid
            // and colors after it returns.
            new PromptDialog(candidate).ShowDialog(this);
        }

		/// <summary>
		/// Инициализация контрола
		/// </summary>
        public void Reload() {

            // Настройки фильтра из опций
            this.Document.KeepLeftOnly = this.Options.IsEnabled();
            this.Document.KeepRightOnly = this.Options.Option2();
            this.Document.KeepBoth = this.Options.Option3();
            this.Document.KeepEqual = this.Options.Option4();

            // Убираем старый источник
            this.Grid.GroupTemplates.Clear();
            // Columns, rows and the data source are cleared before rebinding, so nothing from the
            // previous binding remains, including the added arrow column.
            this.Grid.Columns.Clear();
            this.Grid.DataRows.Clear();
            this.Grid.DataSource = null;

            // Указываем модель источником
            this.Grid.DataSource = this.Document.GetItems();

            // Методы иницализации контрола
            this.EnsureArrowColumn();
            // EnsureArrowColumn runs first so that the arrow column exists when ConfigureColumns
            // places it at index 3 and sets its visibility.
            this.ConfigureColumns();
            // Click handlers are attached to the rows that the new binding has just created.
            this.HookRowClicks();
            // The refresh comes before ResizeColumns, which then shares width only among the
            // columns ConfigureColumns left visible.
            this.Grid.Refresh();
            
            // Подгоняем ширину колонок
            this.ResizeColumns();

            // Выделяем измененные цвета
            this.RefreshColors();
        }

        /// <summary>
        /// Sets the display order TY, Bdc, BVm, BVn, BVN by visible index; Bdc is shown only when
        /// ShowKeepColumn is true, BVn and BVN only in mode A, and any other bound field is hidden.
        /// </summary>
        private void ConfigureColumns() {
            foreach (Xceed.Grid.Column column in this.Grid.Columns) {
                string fieldName = column.FieldName;
                if (fieldName == StringTable.TY()) {
                    column.VisibleIndex = 0;
                    column.Title = StringTable.BAx();
                } else if (fieldName == StringTable.Bdc()) {
                    column.VisibleIndex = 1;
                    column.Visible = this.ShowKeepColumn();
                    column.Title = StringTable.BVO();
                } else if (fieldName == StringTable.BVm()) {
                    column.Title = StringTable.BVo();
                    column.VisibleIndex = 2;
                } else if (fieldName == StringTable.BVn()) {
                    column.VisibleIndex = 3;
                    column.Visible = this.Mode == ItemKind.A;
                } else if (fieldName == StringTable.BVN()) {
                    column.VisibleIndex = 4;
                    column.Visible = this.Mode == ItemKind.A;
                    column.Title =  Mode == ItemKind.a ? StringTable.Buq() : StringTable.BVP();
                } else {
                    column.Visible = false;
                }
            }
        }

        /// <summary>
        /// Adds the BVn column when the bound data lacks it, then fills one cell per source item.
        /// </summary>
        protected void EnsureArrowColumn() {
            const char arrow = '→';
            String arrowText = arrow.ToString();
            if (this.Grid.Columns[StringTable.BVn()] == null)
                this.Grid.Columns.Add(new Xceed.Grid.Column(StringTable.BVn()));

            // Loops over source items but indexes Grid.DataRows, so the rows and items have to
            // line up one for one.
            for (int i = 0; i < this.Document.GetItems().Count; i++) {
                Xceed.Grid.DataRow row = this.Grid.DataRows[i];
                Xceed.Grid.Cell cell = row.Cells[StringTable.BVn()];
                cell.Font = new Font(StringTable.RL(), 8.25F);
                Candidate candidate = (Candidate)this.Document.GetItems()[i];
                // A cell shows the arrow unless both KeyValue and LeftValue equal
                // StringTable.ao(); in that case it shows that same value.
                cell.Value = candidate.KeyValue() == StringTable.ao() && candidate.LeftValue() == StringTable.ao() ? StringTable.ao() : arrowText;
                row.HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Center;
            }

            this.Grid.Columns[StringTable.BVn()].Title = StringTable.ao();
        }

        /// <summary>
        /// The arrow column is fixed at 20 and the TY column fitted to its content; the width that
        /// remains is split evenly among the visible resizable columns.
        /// </summary>
        protected virtual void ResizeColumns() {
            Xceed.Grid.Column arrowColumn = this.Grid.Columns[StringTable.BVn()];
            arrowColumn.Width = 20;
            Xceed.Grid.Column nameColumn = this.Grid.Columns[StringTable.TY()];
            nameColumn.Width = nameColumn.GetFittedWidth();
            ArrayList columns = this.GetResizableColumns();
            // For example, a grid width of 400, TY 100, a visible arrow column of 20, a row
            // selector pane of 12 and the fixed 23 leave 245, which over 3 columns gives 81 each;
            // a hidden arrow column counts as 0, and a result of 0 or less leaves the widths
            // unchanged.
            int width = (this.Grid.Width - nameColumn.Width - (!((Xceed.Grid.GridElement)arrowColumn).Visible ? 0 : arrowColumn.Width) - this.Grid.RowSelectorPane.Width - 23) / columns.Count;
            if (width > 0) {
                foreach (Xceed.Grid.Column column in columns) {
                    column.Width = width;
                }
            }
        }
        
        protected virtual void HookRowClicks() {
            // Only mode A reacts to cell clicks; in other modes no handlers are attached.
            if (Mode == ItemKind.A) {
                foreach (Xceed.Grid.DataRow row in (IEnumerable)this.Grid.DataRows) {
                    foreach (Xceed.Grid.Cell cell in (IEnumerable)row.Cells)
                        cell.Click += new EventHandler(this.OnGridClick);
                }
            }
        }

		/// <summary>
		/// Выделить цветом измененные ячейки
		/// </summary>
        public void RefreshColors(){
            // One color provider is chosen per pass, from Mode and the options, and used for every
            // row.
            IColorProvider colors = this.CreateColorizer();
            // Counts by source items and indexes grid rows by the same i.
            for (int i = 0; i < this.Document.GetItems().Count; i++) {
                Candidate candidate = (Candidate)this.Document.GetItems()[i];
                Xceed.Grid.DataRow row = this.Grid.DataRows[i];
                row.Cells[StringTable.TY()].BackColor = colors.Primary(candidate);
                row.Cells[StringTable.BVm()].ForeColor = colors.Secondary(candidate);
                row.Cells[StringTable.Bdc()].ForeColor = colors.Accent(candidate);
                row.Cells[StringTable.BVn()].ForeColor = colors.Foreground(candidate);
                row.Cells[StringTable.BVN()].ForeColor = colors.Background(candidate);
            }

            // Fonts are applied in a second pass, after all colors are set.
            for (int rowIndex = 0; rowIndex < this.Grid.DataRows.Count; rowIndex++)
                this.ApplyRowFont(rowIndex);

        }

		/// <summary>
		/// Получить цвета измененных ячеек
		/// </summary>
        protected virtual IColorProvider CreateColorizer() {
            // Mode A picks HighlightColorScheme while IsVisible is false and BaseColorScheme
            // otherwise; mode a picks DefaultColorScheme, and any other mode picks
            // LightColorScheme.
            switch (Mode) {
                case ItemKind.A: {
                    if (!this.Options.IsVisible())
                        return new HighlightColorScheme();

                    return new BaseColorScheme();
                }
                case ItemKind.a:
                    return new DefaultColorScheme();
                default:
                    return new LightColorScheme();
            }
        }

		/// <summary>
		/// Ячейка кликнута
		/// </summary>
        protected virtual void OnGridClick(object sender, EventArgs e) {
            // The grid's current cell is used instead of sender, and its AccessibleName serves as
            // the field name that tells which column was clicked.
            Xceed.Grid.Cell cell = this.Grid.CurrentCell;
            Xceed.Grid.DataRow row = (Xceed.Grid.DataRow)cell.ParentRow;
            Candidate candidate = (Candidate)this.Document.GetItems()[row.Index];
            string fieldName = cell.AccessibleName;
            // For a conflicting candidate while IsVisible is false, outside mode a, only the BVN
            // cell responds, by opening the dialog; values can't be picked by clicking.
            if (candidate.HasConflict() && !this.Options.IsVisible() && Mode != ItemKind.a) {
                if (fieldName == StringTable.BVN())
                    this.ShowDetails(candidate);
            } else {
                if (fieldName == StringTable.BVN()) {
                    this.ShowDetails(candidate);
                } else if (fieldName == StringTable.Bdc()) {
                    // Clicking Bdc copies LeftValue into the right value and clicking BVm copies
                    // KeyValue; when key and left differ, ApplyRowFont then bolds the clicked
                    // cell.
                    candidate.SetRightValue(candidate.LeftValue());
                } else if (fieldName == StringTable.BVm()) {
                    candidate.SetRightValue(candidate.KeyValue());
                }
            }

            // Repaints and recolors so that fonts and colors follow the changed right value.
            this.Grid.Refresh();
            this.RefreshColors();
        }

        protected virtual void OnKeepLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            // After C is called on the source, the grid is rebuilt with Reload instead of just
            // being refreshed.
            this.Document.C();
            this.Reload();
        }

        protected virtual void OnMergeLinkClicked(object sender, LinkLabelLinkClickedEventArgs e) {
            // Acts on the row of the current cell, so nothing is done without a current cell.
            if (this.Grid.CurrentCell == null)
                return;
            // The row index maps the current cell's row to its source item, as in OnGridClick.
            Xceed.Grid.DataRow row = (Xceed.Grid.DataRow)this.Grid.CurrentCell.ParentRow;
            Candidate candidate = (Candidate)this.Document.GetItems()[row.Index];
            this.ShowDetails(candidate);
            this.Grid.Refresh();
            this.RefreshColors();
        }

		/// <summary>
		/// Добавить колонку в список, если она видима
		/// </summary>
        private void AddVisibleColumn(string fieldName, ArrayList columns) {
            Xceed.Grid.Column column = this.Grid.Columns[fieldName];
            if (column != null && column.Visible)
                columns.Add(column);
        }

		/// <summary>
		/// Колонки, ширина которых меняется при ресайзе
		/// </summary>
        private ArrayList GetResizableColumns() {
            // The order is BVm, Bdc, BVN; the TY and arrow columns are left out, so width changes
            // are shared only among these three.
            ArrayList columns = new ArrayList();
            this.AddVisibleColumn(StringTable.BVm(), columns);
            this.AddVisibleColumn(StringTable.Bdc(), columns);
            this.AddVisibleColumn(StringTable.BVN(), columns);
            return columns;
        }

		/// <summary>
		/// Размер изменился
		/// </summary>
        protected virtual void OnGridSizeChanged(object sender, EventArgs e) {
            // Spreads the change in grid width evenly among the visible resizable columns; for
            // example, going from 300 to 330 with 3 columns adds 10 to each, while going from 300
            // to 293 with 2 columns gives a step of -3 by integer division, and any remainder is
            // dropped.
            int width = this.Grid.Width;
            int delta = width - this.LastWidth;
            ArrayList columns = this.GetResizableColumns();
            if (columns.Count != 0) {
                int step = delta / columns.Count;
                foreach (Xceed.Grid.Column column in columns) {
                    int newWidth = column.Width + step;
                    // A column whose width would fall below 0 keeps its current width.
                    if (newWidth >= 0 && ((Xceed.Grid.GridElement)column).Visible)
                        column.Width = newWidth;
                }
            }
            // LastWidth is updated even when no column changed, so the next change is measured
            // from the current width.
            this.LastWidth = width;
        }

        #endregion
    }
}
