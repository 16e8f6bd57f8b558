/*
 * Provides type-to-search for a grid: typing while the grid has focus overlays a text box on the
 * current column's header, highlights every data row whose cell text matches, and makes the first
 * match current. Grid KeyDown arms a flag, and the following KeyPress opens the box with the typed
 * character; the box's TextChanged reruns the match. A small picture box beside it cycles the
 * match rule between contains, ends-with and starts-with. Highlighted rows are kept in one list so
 * the next search can clear them, and searchDelegate, which hides the box, is hooked to many grid
 * and column events so the overlay disappears when layout or focus changes.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Xceed.Grid;
using OBVEVO.Common.CS.UI.Grids.Icons;

namespace OBVEVO.Common.CS.Grid
{
	/// <summary>
	/// Summary description for QuickSearch.
	/// </summary>
	public partial class QuickSearch
	{
		/// <summary>
		/// Match rule applied to the upper-cased cell text.
		/// </summary>
		public enum TypeSearchEnum
		{
			StartsWith,
			IndexOf,
			EndsWith
		}

		/// <summary>
		/// Raised after each non-blank search with the number of rows matched.
		/// </summary>
		public delegate void SearchChangedEventHandler(int count);
		public event SearchChangedEventHandler SearchChangedEvent;

		public QuickSearch()
		{
			this.tbSearch = new TextBox();
			tbSearch.Name = "TextBoxSearch";
            tbSearch.KeyDown += new KeyEventHandler(this.tbSearch_KeyDown);
            tbSearch.TextChanged += new EventHandler(this.tbSearch_TextChanged);
			tbSearch.LostFocus += new EventHandler(this.tbSearch_LostFocus);
			tbSearch.Visible = false;
			// With AutoSize off the box can take the full header cell height assigned when it is
			// shown.
			tbSearch.AutoSize = false;
		    // The initial image and tooltip correspond to the IndexOf default of TypeSearch.
		    this.pictureBox = new PictureBox {Name = "TypeImage", Visible = false, Image = BaseIconList.LoadImage("mid.png")};

            pictureBox.Click += OpenChangeType;
            pictureBox.SizeMode = PictureBoxSizeMode.StretchImage;
			pictureBox.BorderStyle = BorderStyle.FixedSingle;
            this.toolTip.SetToolTip(this.pictureBox, "Значение содержит");
            toolTip.Active = true;
            // Every hide path goes through this delegate, so it has to be set before Initialize
            // hooks it to grid events.
            searchDelegate = this.tbSearch_Hide;
        }

		/// <summary>
		/// Must run before any search. It stores the grid, hooks its keyboard events and adds the
		/// box and picture box to the grid's own controls, so header cell bounds can serve directly
		/// as their location.
		/// </summary>
		public void Initialize(GridControl grid)
		{
			this.grid = grid;
			this.grid.KeyDown += new KeyEventHandler(this.tbSearch_StringSearch);
			this.grid.KeyPress += new KeyPressEventHandler(this.tbSearch_StringSearch);
			this.grid.AddingDataRow += new AddingDataRowEventHandler(this.tbSearch_StringSearch);
			
			this.grid.FirstVisibleColumnChanged += this.searchDelegate;
            this.grid.Controls.Add(this.tbSearch);
            this.grid.Controls.Add(this.pictureBox);
			
		}      

		/// <summary>
		/// Public field; only OpenChangeType updates the icon and tooltip, so a direct assignment
		/// leaves them as they were.
		/// </summary>
		public TypeSearchEnum TypeSearch = TypeSearchEnum.IndexOf;
		/// <summary>
		/// Rows highlighted by the last search in grid order; the first one becomes current.
		/// </summary>
		private ArrayList rows = new ArrayList();
        private ToolTip toolTip = new ToolTip();

		private void tbSearch_StringSearch(string value) 
		{
			// Nothing opens on a group row or before a column has been chosen.
			if(this.grid.CurrentRow is GroupManagerRow || this.currentColumn == null) 
				return;

            // The box is positioned from the header cells of the first fixed header row; if that
            // row is not a column manager row, nothing is shown.
            this.columnManagerRow = this.grid.FixedHeaderRows[0] as ColumnManagerRow;
            if (this.columnManagerRow != null)
            {
                foreach (ColumnManagerCell cell in this.columnManagerRow.Cells)
                {
                    cell.Click += this.searchDelegate;
                    cell.VisibleChanged += this.searchDelegate;
                }
            }
		    if (this.columnManagerRow != null)
		    {
		        var cell = (ColumnManagerCell)this.columnManagerRow.Cells[this.currentColumn.FieldName];

		        this.tbSearch.Size = cell.Bounds.Size;
		        this.tbSearch.Location = cell.Bounds.Location;
		        // The text is cleared, the box focused, and then the value assigned, which raises
		        // TextChanged and searches for the new text. The caret is put at the end so
		        // further typing appends.
		        this.tbSearch.Text = "";
		        this.tbSearch.Visible = true;
		        this.tbSearch.Focus();
		        this.tbSearch.Text = value;
		        this.tbSearch.SelectionStart = value.Length;
		        this.tbSearch.SelectionLength = 0;

		        // Room for the square picture box: a 100×20 header cell gives an 80-wide box and a
		        // 20×20 picture at X + 80.
		        this.tbSearch.Width = this.tbSearch.Width - this.tbSearch.Height;

		        this.pictureBox.Size = new System.Drawing.Size(this.tbSearch.Height, this.tbSearch.Height);
		        this.pictureBox.Location = this.tbSearch.Location;
		        this.pictureBox.Left = this.tbSearch.Location.X + this.tbSearch.Width;
		        this.pictureBox.Visible = true;

		        // Resizing or reordering any column hides the box, since its position would no
		        // longer match the header.
		        foreach (Column column in this.grid.Columns)
		        {
		            column.WidthChanged += this.searchDelegate;
		            column.VisibleIndexChanged += this.searchDelegate;
		        }

		        this.SearchAction();
		    }
		}

		private void SearchAction() 
		{
			// The old highlight is removed first, so a blank text leaves no rows marked and raises
			// no count event.
			this.destructSearch();
			if(this.tbSearch.Text.Trim() == String.Empty) {
				return;
			}

			foreach(DataRow row in this.grid.DataRows) {
                CellCollection cells = row.Cells;

                Cell cell = cells[this.currentColumn.FieldName];
			    // Booleans compare as two fixed labels, and other cells use the text the grid
			    // paints, so display formatting matters. Both sides are upper-cased so case is
			    // ignored.
			    string dataText = cell.Value is bool ? ((bool) cell.Value ? "ДА" : "НЕТ") : cells[this.currentColumn.FieldName].GetTextToPaint().ToUpper();

				switch (TypeSearch) {
					case TypeSearchEnum.StartsWith:
						if(dataText.StartsWith(this.tbSearch.Text.ToUpper())) {
							this.SelectRow(row, true);
						}
						break;
                    case TypeSearchEnum.EndsWith:
						if(dataText.EndsWith(this.tbSearch.Text.ToUpper())) {
							this.SelectRow(row, true);
						}
						break;
					case TypeSearchEnum.IndexOf:
						if(dataText.IndexOf(this.tbSearch.Text.ToUpper()) != -1) {
							this.SelectRow(row, true);
						}
						break;
				}
			}
			this.CurrentRowAction();
			if (this.SearchChangedEvent != null) this.SearchChangedEvent(this.rows.Count);
		}

		private void SelectRow(DataRow row, bool select) 
		{
			// Unselecting only resets the colour; the caller clears the list.
			if(!select) {
                row.BackColor = System.Drawing.SystemColors.Window;
                return;
			}

			row.BackColor = System.Drawing.SystemColors.Highlight;
			this.rows.Add(row);
		}

		private void destructSearch() 
		{
			foreach(DataRow row in this.rows) {
				this.SelectRow(row, false);
			}
			this.rows.Clear();
		}

		private void CurrentRowAction() 
		{
            // With no matches, the current row and selection stay as they were.
            if (this.rows.Count != 0) 
			{
				this.grid.CurrentRow = this.rows[0] as DataRow;
				this.grid.SelectedRows.Clear();
				this.grid.SelectedRows.Add(this.grid.CurrentRow);
				this.grid.CurrentRow.BringIntoView();
			}
		}

		/// <summary>
		/// Moves the search to the next visible column in the offset direction. With columns 0–3,
		/// current 1, column 2 hidden and offset +1, the loop passes 2 and lands on 3. From 3 with
		/// +1, index 4 is out of range and nothing changes. Otherwise the box reopens over the new
		/// column with the same text.
		/// </summary>
		private void ColumnChanged(int offset)
		{
		    int i = this.currentColumn.Index;
            do
            {
                i += offset;
                if ((i > this.currentColumn.GridControl.Columns.Count - 1) || (i < 0))
                    return;
            } while (!this.currentColumn.GridControl.Columns[i].Visible);
		    this.currentColumn = this.currentColumn.GridControl.Columns[i];

			this.tbSearch_StringSearch(this.tbSearch.Text);
		}

		private void tbSearch_StringSearch(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Opens the search with the typed character only when the preceding KeyDown armed it.
			if(this.isSearch) {
				this.tbSearch_StringSearch(e.KeyChar.ToString());
			}
		}

		private void tbSearch_StringSearch(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// Ctrl or Alt chords disarm typing, so shortcuts do not open the search.
			if (e.Control || e.Alt)
			{
				this.isSearch = false;
                return;
			} 

			switch(e.KeyCode) 
			{
                // Navigation and confirm keys hide the box; any other key arms the search for the
                // KeyPress that follows.
                case Keys.Tab:
                case Keys.Return:
                    case Keys.Escape:
                    case Keys.Up:
                    case Keys.Down:
					this.searchDelegate(null, null);
					break;
				default:
					this.isSearch = true;
					break;
			}
		}

		/// <summary>
		/// Hides the search, then makes the cell's column the one searched next, unless it holds
		/// booleans, in which case the previous column stays.
		/// </summary>
		private void CurrentCell_ChangedEx(object sender, EventArgs e)
		{
			this.searchDelegate(null, null);

            if ((sender as Cell).ParentColumn.DataType == typeof(bool))
                return;

			this.grid.CurrentColumn = (sender as Cell).ParentColumn;
			
			this.currentColumn = (sender as Cell).ParentColumn;
		}

	    #region Хождение поля поиска	

		/// <summary>
		/// Disarms, hides both overlays and returns focus to the grid; highlighted rows stay marked
		/// until the next search clears them.
		/// </summary>
		private void tbSearch_Hide(object sender, EventArgs e)
	    {
            this.isSearch = false;
            this.tbSearch.Visible = this.pictureBox.Visible = false;
            this.grid.Focus();
	    }

        private void tbSearch_KeyDown(object sender, KeyEventArgs e)
		{
			switch (e.KeyCode) 
			{
                // The same keys as on the grid, except Tab.
                case Keys.Return:
                    case Keys.Escape:
                    case Keys.Up:
                    case Keys.Down:
					this.searchDelegate(null, null);
					break;
			}
			// Ctrl+Left or Ctrl+Right moves the search to the neighbouring visible column, keeping
			// the text.
			if (e.Control)
			{
				switch (e.KeyCode)
				{
                    case Keys.Left:
						this.ColumnChanged(-1);
						break;
                    case Keys.Right:
						this.ColumnChanged(1);break;
				}			
			}
		}

        private void tbSearch_TextChanged(object sender, EventArgs e)
        {
            this.SearchAction();
        }

		/// <summary>
		/// Any focus loss from the box hides it.
		/// </summary>
		private void tbSearch_LostFocus(object sender, EventArgs e)
		{
			this.searchDelegate(null, null);
		}
        #endregion

		/// <summary>
		/// Cycles the rule contains → ends-with → starts-with → contains and updates the icon and
		/// tooltip. It then reopens the search so rows are matched again under the new rule.
		/// </summary>
		private void OpenChangeType(object sender, EventArgs e)
		{
		    switch (this.TypeSearch) 
            {
                case TypeSearchEnum.StartsWith:
                    this.pictureBox.Image = BaseIconList.LoadImage("mid.png");
                    this.toolTip.SetToolTip(this.pictureBox, "Значение содержит");
			        this.TypeSearch = TypeSearchEnum.IndexOf;
			        this.tbSearch_StringSearch(this.tbSearch.Text);
			        break;
                case TypeSearchEnum.IndexOf:
                    this.pictureBox.Image = BaseIconList.LoadImage("bot.png");
                    this.toolTip.SetToolTip(this.pictureBox, "Значение заканчивается на ");
			        this.TypeSearch = TypeSearchEnum.EndsWith;
			        this.tbSearch_StringSearch(this.tbSearch.Text);
			        break;
                case TypeSearchEnum.EndsWith:
                    this.pictureBox.Image = BaseIconList.LoadImage("up.png");
                    this.toolTip.SetToolTip(this.pictureBox, "Значение начинается на ");
			        this.TypeSearch = TypeSearchEnum.StartsWith;
			        this.tbSearch_StringSearch(this.tbSearch.Text);
				    break;
			}
		}

		/// <summary>
		/// The column being searched; while null, the search box does not open.
		/// </summary>
		private Xceed.Grid.Column currentColumn;
		private readonly TextBox tbSearch;
		private readonly PictureBox pictureBox;
		private GridControl grid;

		/// <summary>
		/// Если нажимали кнопка то сразу начинаем поиск
		/// </summary>
		private bool isSearch;
		/// <summary>
		/// Header row found on the last opening; it is looked up again on every opening.
		/// </summary>
		private ColumnManagerRow columnManagerRow;

		/// <summary>
		/// Points to tbSearch_Hide and is kept as a field so the same delegate instance is attached
		/// to every event.
		/// </summary>
		private EventHandler searchDelegate;
	}
}
