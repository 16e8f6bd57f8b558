/*
 * Adds type-to-search to an Xceed grid. After Attach, a keystroke in the grid opens a text box
 * over the header cell of the last clicked column. Each change to that text highlights the
 * matching data rows, selects the first one and reports the match count to subscribed handlers. A
 * small picture button beside the box cycles the match mode. Navigation keys, lost focus, cell
 * clicks and header or column layout changes all hide the box through one shared handler.
 */
namespace App.Grid {
    public class IncrementalSearch {
        public delegate void MatchCountHandler(int count);
        private MatchCountHandler matchesFound;

        /// <summary>
        /// Adds a handler without locking: the combined delegate is stored only if the field still
        /// holds the value it was built from; otherwise the loop rebuilds it from the newer value.
        /// </summary>
        public void MatchesFound(MatchCountHandler handler) {
            MatchCountHandler newDelegate;
            MatchCountHandler currentDelegate;
            do {
                currentDelegate = matchesFound;
                newDelegate = (MatchCountHandler)System.Delegate.Combine(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref matchesFound, newDelegate, currentDelegate) != currentDelegate);
        }

        /// <summary>
        /// Removes a handler with the same compare-and-retry loop; removing a handler that was
        /// never added leaves the list as it was.
        /// </summary>
        public void MatchesFound2(MatchCountHandler handler) {
            MatchCountHandler newDelegate;
            MatchCountHandler currentDelegate;
            do {
                currentDelegate = matchesFound;
                newDelegate = (MatchCountHandler)System.Delegate.Remove(currentDelegate, handler);
            } while (System.Threading.Interlocked.CompareExchange(ref matchesFound, newDelegate, currentDelegate) != currentDelegate);
        }

        public enum SearchMode {
            StartsWith = 0,
            Contains = 1,
            EndsWith = 2,
        }

        private System.Windows.Forms.TextBox searchBox;
        private System.Windows.Forms.PictureBox modeButton;
        private Xceed.Grid.GridControl grid;
        private Xceed.Grid.Column searchColumn;

        /// <summary>
        /// Read on every search; OnModeButtonClick keeps it in step with the button image and
        /// tooltip, but setting it directly changes neither.
        /// </summary>
        public SearchMode Mode = SearchMode.Contains;
        /// <summary>
        /// Set by a plain KeyDown in the grid and cleared by Ctrl/Alt chords and by hiding, so
        /// KeyPress opens the box only after a qualifying KeyDown.
        /// </summary>
        private bool searchEnabled;
        private Xceed.Grid.ColumnManagerRow columnManagerRow;
        /// <summary>
        /// A single delegate instance reused for every hide trigger, and also called directly with
        /// null arguments.
        /// </summary>
        private System.EventHandler hideHandler;
        /// <summary>
        /// Rows currently painted with the highlight color, in grid order, so the next search can
        /// restore them and the first can be selected.
        /// </summary>
        private System.Collections.ArrayList matches = new System.Collections.ArrayList();
        private System.Windows.Forms.ToolTip toolTip = new System.Windows.Forms.ToolTip();

        public IncrementalSearch() {
            searchBox = new System.Windows.Forms.TextBox();
            searchBox.Name = App.Resources.StringTable.SearchBoxName();
            searchBox.KeyDown += OnSearchBoxKeyDown;
            searchBox.TextChanged += OnSearchTextChanged;
            searchBox.LostFocus += OnSearchBoxLostFocus;
            searchBox.Visible = false;
            searchBox.AutoSize = false;

            modeButton = new System.Windows.Forms.PictureBox();
            modeButton.Name = App.Resources.StringTable.ModeButtonName();
            modeButton.Visible = false;
            modeButton.Image = ResourceImages.Get(App.Resources.StringTable.ContainsIcon());
            modeButton.Click += OnModeButtonClick;
            modeButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            modeButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;

            toolTip.SetToolTip(modeButton, App.Resources.StringTable.ContainsToolTip());
            toolTip.Active = true;

            hideHandler = new System.EventHandler(HideSearchBox);
        }

        /// <summary>
        /// Must be called before use: it wires the grid's key and row events and adds the text box
        /// and button to the grid's controls, so their locations are in grid coordinates.
        /// </summary>
        public void Attach(Xceed.Grid.GridControl gridControl) {
            grid = gridControl;
            grid.KeyDown += this.OnGridKeyDown;
            grid.KeyPress += OnGridKeyPress;
            grid.AddingDataRow += OnAddingDataRow;
            grid.FirstVisibleColumnChanged += hideHandler;
            grid.Controls.Add(searchBox);
            grid.Controls.Add(modeButton);
        }

        private void ShowSearchBox(string text) {
            // Nothing opens until a cell click has set searchColumn, and nothing opens while a
            // group manager row is current.
            if (grid.CurrentRow is Xceed.Grid.GroupManagerRow || searchColumn == null) {
                return;
            }
            // Uses only the first fixed header row; if that row is not a ColumnManagerRow, the box
            // stays hidden.
            columnManagerRow = grid.FixedHeaderRows[0] as Xceed.Grid.ColumnManagerRow;
            if (columnManagerRow != null) {
                // Clicking a header cell or changing its visibility hides the box, since the box
                // sits on a header cell's bounds.
                foreach (Xceed.Grid.ColumnManagerCell headerCell in columnManagerRow.Cells) {
                    headerCell.Click += hideHandler;
                    headerCell.VisibleChanged += hideHandler;
                }
                Xceed.Grid.ColumnManagerCell cell = (Xceed.Grid.ColumnManagerCell)columnManagerRow.Cells[searchColumn.FieldName];
                searchBox.Size = cell.Bounds.Size;
                searchBox.Location = cell.Bounds.Location;
                // Each Text assignment raises TextChanged and runs a search; the caret is then put
                // after the last character, so further typing appends.
                searchBox.Text = App.Resources.StringTable.EmptyText();
                searchBox.Visible = true;
                searchBox.Focus();
                searchBox.Text = text;
                searchBox.SelectionStart = text.Length;
                searchBox.SelectionLength = 0;
                // Example: a header cell 120 wide and 20 high gives a box 100 wide and a 20 by 20
                // button at its right edge, so together they cover the cell.
                searchBox.Width = searchBox.Width - searchBox.Height;
                modeButton.Size = new System.Drawing.Size(searchBox.Height, searchBox.Height);
                modeButton.Location = searchBox.Location;
                modeButton.Left = searchBox.Location.X + searchBox.Width;
                modeButton.Visible = true;
                // Resizing or reordering any column also hides the box, because the box is placed
                // on the header cell's old bounds.
                foreach (Xceed.Grid.Column column in grid.Columns) {
                    column.WidthChanged += hideHandler;
                    column.VisibleIndexChanged += hideHandler;
                }
                RunSearch();
            }
        }

        /// <summary>
        /// Clears old highlights first, so a blank or whitespace-only query leaves no row
        /// highlighted, selects nothing and reports no count.
        /// </summary>
        private void RunSearch() {
            ClearMatches();
            if (searchBox.Text.Trim() == string.Empty) {
                return;
            }
            foreach (Xceed.Grid.DataRow row in grid.DataRows) {
                Xceed.Grid.Cell cell = row.Cells[searchColumn.FieldName];
                string str;
                // Boolean cells are compared as the string table's yes/no texts without
                // upper-casing. Other cells use their painted text in upper case against the
                // upper-cased query. For example, painted "Smith" and query "mi" give
                // "SMITH".IndexOf("MI") = 1, which is a match in Contains mode.
                if (cell.Value is bool) {
                    str = (bool)cell.Value ? App.Resources.StringTable.YesText() : App.Resources.StringTable.NoText();
                } else {
                    str = row.Cells[searchColumn.FieldName].GetTextToPaint().ToUpper();
                }
                // The query is matched untrimmed, so any leading or trailing spaces must also
                // appear in the cell text.
                switch (Mode) {
                    case SearchMode.StartsWith: {
                        if (str.StartsWith(searchBox.Text.ToUpper())) {
                            Highlight(row, true);
                        }
                        break;
                    }
                    case SearchMode.EndsWith: {
                        if (str.EndsWith(searchBox.Text.ToUpper())) {
                            Highlight(row, true);
                        }
                        break;
                    }
                    case SearchMode.Contains: {
                        if (str.IndexOf(searchBox.Text.ToUpper()) != -1) {
                            Highlight(row, true);
                        }
                        break;
                    }
                }
            }
            SelectFirstMatch();
            // Reported after selection, and only for a non-blank query; zero is reported when
            // nothing matched.
            matchesFound?.Invoke(matches.Count);
        }

        /// <summary>
        /// false restores the window color without touching the list; true paints the highlight and
        /// records the row, so the list is emptied only by ClearMatches.
        /// </summary>
        private void Highlight(Xceed.Grid.DataRow row, bool isMatch) {
            if (!isMatch) {
                row.BackColor = System.Drawing.SystemColors.Window;
                return;
            }
            row.BackColor = System.Drawing.SystemColors.Highlight;
            matches.Add(row);
        }

        private void ClearMatches() {
            foreach (Xceed.Grid.DataRow row in matches) {
                Highlight(row, false);
            }
            matches.Clear();
        }

        private void SelectFirstMatch() {
            if (matches.Count != 0) {
                // The first match is the earliest in grid.DataRows order; it replaces the whole
                // selection and is scrolled into view.
                grid.CurrentRow = (Xceed.Grid.Row)(matches[0] as Xceed.Grid.DataRow);
                grid.SelectedRows.Clear();
                grid.SelectedRows.Add(grid.CurrentRow);
                grid.CurrentRow.BringIntoView();
            }
        }

        /// <summary>
        /// Moves searchColumn by step, skipping hidden columns; if an edge is reached first,
        /// nothing changes. Example: from index 2 with step 1, a hidden column 3 and a visible
        /// column 4 give column 4.
        /// </summary>
        private void MoveToColumn(int step) {
            int i = searchColumn.Index;
            i += step;
            if (searchColumn.GridControl.Columns.Count - 1 < i || i < 0) {
                return;
            }
            while (searchColumn.GridControl.Columns[i].Visible == false) {
                i += step;
                if (searchColumn.GridControl.Columns.Count - 1 < i || i < 0) {
                    return;
                }
            }
            searchColumn = searchColumn.GridControl.Columns[i];
            // Reopens the box at the new column with the same text, which moves the box and
            // searches the new column.
            ShowSearchBox(searchBox.Text);
        }

        private void OnGridKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e) {
            if (searchEnabled) {
                // The typed character becomes the whole query and replaces any earlier text.
                ShowSearchBox(e.KeyChar.ToString());
            }
        }

        private void OnGridKeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
            // Ctrl and Alt chords disable search, so shortcut keys do not open the box.
            if (e.Control || e.Alt) {
                searchEnabled = false;
            } else {
                switch (e.KeyCode) {
                    case System.Windows.Forms.Keys.Tab:
                    case System.Windows.Forms.Keys.Return:
                    case System.Windows.Forms.Keys.Escape:
                    case System.Windows.Forms.Keys.Up:
                    case System.Windows.Forms.Keys.Down: {
                        // Navigation keys close the box, which also clears searchEnabled, so the
                        // KeyPress that follows does nothing.
                        hideHandler(null, null);
                        break;
                    }
                    default: {
                        searchEnabled = true;
                        break;
                    }
                }
            }
        }

        private void OnAddingDataRow(object sender, Xceed.Grid.AddingDataRowEventArgs e) {
            // Subscribes every cell of each new row, which is how a cell click chooses the search
            // column.
            foreach (Xceed.Grid.DataCell cell in e.DataRow.Cells) {
                cell.Click += OnCellClick;
            }
        }

        private void OnCellClick(object sender, System.EventArgs e) {
            hideHandler(null, null);
            // Clicks on boolean columns close the box but keep the previous search column.
            if ((sender as Xceed.Grid.Cell).ParentColumn.DataType == typeof(bool)) {
                return;
            }
            grid.CurrentColumn = (sender as Xceed.Grid.Cell).ParentColumn;
            searchColumn = (sender as Xceed.Grid.Cell).ParentColumn;
        }

        private void HideSearchBox(object sender, System.EventArgs e) {
            // After this, the next KeyPress opens nothing until another plain KeyDown; focus goes
            // back to the grid.
            searchEnabled = false;
            searchBox.Visible = false;
            modeButton.Visible = false;
            grid.Focus();
        }

        private void OnSearchBoxKeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
            switch (e.KeyCode) {
                case System.Windows.Forms.Keys.Return:
                case System.Windows.Forms.Keys.Escape:
                case System.Windows.Forms.Keys.Up:
                case System.Windows.Forms.Keys.Down: {
                    hideHandler(null, null);
                    break;
                }
            }
            // Ctrl+Left and Ctrl+Right move the box to the neighbouring visible column and keep
            // the text.
            if (e.Control) {
                switch (e.KeyCode) {
                    case System.Windows.Forms.Keys.Left: {
                        MoveToColumn(-1);
                        break;
                    }
                    case System.Windows.Forms.Keys.Right: {
                        MoveToColumn(1);
                        break;
                    }
                }
            }
        }

        private void OnSearchTextChanged(object sender, System.EventArgs e) {
            RunSearch();
        }

        private void OnSearchBoxLostFocus(object sender, System.EventArgs e) {
            // Losing focus, for example by clicking elsewhere, closes the box and returns focus to
            // the grid.
            hideHandler(null, null);
        }

        private void OnModeButtonClick(object sender, System.EventArgs e) {
            // Cycles StartsWith to Contains to EndsWith and back, updating the icon and tooltip,
            // then reopens the box so the current text is searched again in the new mode.
            switch (Mode) {
                case SearchMode.StartsWith: {
                    modeButton.Image = ResourceImages.Get(App.Resources.StringTable.ContainsIcon());
                    toolTip.SetToolTip(modeButton, App.Resources.StringTable.ContainsToolTip());
                    Mode = SearchMode.Contains;
                    ShowSearchBox(searchBox.Text);
                    break;
                }
                case SearchMode.Contains: {
                    modeButton.Image = ResourceImages.Get(App.Resources.StringTable.EndsWithIcon());
                    toolTip.SetToolTip(modeButton, App.Resources.StringTable.EndsWithToolTip());
                    Mode = SearchMode.EndsWith;
                    ShowSearchBox(searchBox.Text);
                    break;
                }
                case SearchMode.EndsWith: {
                    modeButton.Image = ResourceImages.Get(App.Resources.StringTable.StartsWithIcon());
                    toolTip.SetToolTip(modeButton, App.Resources.StringTable.StartsWithToolTip());
                    Mode = SearchMode.StartsWith;
                    ShowSearchBox(searchBox.Text);
                    break;
                }
            }
        }
    }
}
