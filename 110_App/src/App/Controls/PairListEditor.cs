/*
 * Edits a list of name and value pairs in a grid, with Add and Remove buttons and a group box that
 * echoes the selected row. BindData fills the name-column autocomplete from a document and fills
 * the rows from a provider; SaveRows later rebuilds the provider's list from the grid. Edits,
 * removals and committed cells are reported through the single handler chain built by
 * AddChangedListener. Validate hands the rows to the grid's own name checks, and Trigger empties
 * the grid and the echo labels.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Forms3;
using App.Adapters2;
using App.Import2;
using App.Formats2;
using App.Grid;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    public class PairListEditor : UserControl, IActionTrigger
    {
        #region fMemberVariables

        /// <summary>
        /// Regular expression that ValidatingGridView.ValidateRows requires every name to match.
        /// Because it is static, one pattern serves all instances.
        /// </summary>
        public static string KeyPattern = StringTable.dov();

        /// <summary>
        /// Multicast chain built by AddChangedListener. It stays null until a listener is added, so
        /// every raise checks it first.
        /// </summary>
        private EventHandler changedHandler;


        private IContainer components;
        private Button addButton;
        private Button removeButton;
        private ValidatingGridView grid;
        private Label nameLabel;
        private GroupBox selectionGroupBox;
        private Label valueLabel;
        private DataGridViewTextBoxColumn nameColumn;
        private DataGridViewTextBoxColumn valueColumn;

        #endregion

        #region MyNearAutoCompleteStringCollection

        /// <summary>
        /// Suggestions shown only while a name-column cell is being edited. They are filled by
        /// LoadAutoCompleteKeys and never cleared in this class.
        /// </summary>
        private AutoCompleteStringCollection autoCompleteKeys = new AutoCompleteStringCollection();
        [System.Runtime.CompilerServices.SpecialName]
        public AutoCompleteStringCollection GetAutoCompleteKeys()
        {
            return this.autoCompleteKeys;
        }
        #endregion //MyNearAutoCompleteStringCollection

        #region - - - Constructor - - -
        public PairListEditor()
        {
            //
            // Required for Windows Designer Support
            //
            this.InitializeComponent();
        }
        #endregion

        #region - - - Grid Handling - - -
        public void BindData(IListProvider provider, IDocument document)
        {
            // Autocomplete keys are loaded only when document is non-null and its
            // GetProcessedCount() result is non-null; the document is then read as an
            // IListProvider.
            bool bIncludeDeleteDomains = document != null && document.GetProcessedCount() != null;
            if (bIncludeDeleteDomains)
            {
                this.LoadAutoCompleteKeys((IListProvider) document);
            }
            if (provider != null)
            {
                this.LoadRows(provider);
            }
        }

        public void LoadAutoCompleteKeys(IListProvider provider)
        {
            // Appends each entry's DisplayText. A second call adds the same keys again, because
            // the collection is not cleared first.
            System.Collections.IEnumerator aEnumerator1 = provider.GetProcessedCount().GetEnumerator();
            while (aEnumerator1.MoveNext())
            {
                autoCompleteKeys.Add(((IDisplayTextProvider) aEnumerator1.Current).DisplayText);
            }
        }

        public void LoadRows(IListProvider provider)
        {
            // Clearing first makes LoadRows a full replace rather than an append.
            grid.Rows.Clear();

            foreach (IDisplayTextProvider pair in provider.GetProcessedCount())
            {
                DataGridViewRow newRow = new DataGridViewRow();

                foreach (DataGridViewColumn dataGridViewColumn in grid.Columns)
                {
                    // Cloning each column's CellTemplate gives the row one cell of the right type
                    // per column, in column order.
                    DataGridViewCell cell = (DataGridViewCell) dataGridViewColumn.CellTemplate.Clone();
                    // Columns other than the name and value columns keep their template's empty
                    // value.
                    if (dataGridViewColumn == nameColumn)
                    {
                        cell.Value = pair.DisplayText;
                    }
                    else if (dataGridViewColumn == valueColumn)
                    {
                        cell.Value = pair.HelpText;
                    }
                    newRow.Cells.Add(cell);
                }
                grid.Rows.Add(newRow);
            }

        }
        public void SaveRows(IListProvider provider)
        {
            // Replaces the provider's list: the existing entries are cleared, then each committed
            // row becomes a NamedField.
            provider.GetProcessedCount().Clear();

            DataGridViewColumnCollection columns = grid.Columns;

            foreach (DataGridViewRow dataGridViewRow in grid.Rows)
            {
                // The placeholder row for new input is skipped.
                if (dataGridViewRow.IsNewRow == false)
                {
                    IDisplayTextProvider newPropPair = new NamedField();
                    // Cell positions are found with IndexOf, so the mapping follows the column
                    // order. A missing or non-string name stays null, while a null value becomes
                    // String.Empty.
                    newPropPair.DisplayText = dataGridViewRow.Cells[columns.IndexOf(nameColumn)].Value as string;
                    newPropPair.HelpText = dataGridViewRow.Cells[columns.IndexOf(valueColumn)].Value as string;
                    if (newPropPair.HelpText == null)
                        newPropPair.HelpText = String.Empty;

                    provider.GetProcessedCount().Add(newPropPair);
                }
            }
        }
        #endregion
        private void GridEditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Attach an event handler to the Control when it is a TextBox.  This will be used the
            // detect changes to the TextBox contents (e.g. if the user pastes into it without typing).
            DataGridView gridview = sender as DataGridView;
            TextBox textbox = e.Control as TextBox;
            if (textbox != null)
            {
                // TextChanged reports edits as they happen, including pasted text, through
                // EditorTextChanged.
                textbox.TextChanged += this.EditorTextChanged;
            }

            // Autocomplete is turned on only for the name column; other columns get
            // AutoCompleteMode.None.
            if (textbox != null &&
                gridview != null &&
                gridview.CurrentCell.ColumnIndex == gridview.Columns.IndexOf(nameColumn))
            {
                textbox.AutoCompleteMode = AutoCompleteMode.Suggest;
                textbox.AutoCompleteCustomSource = autoCompleteKeys;
                textbox.AutoCompleteSource = AutoCompleteSource.CustomSource;
            }
            else
            {
                textbox.AutoCompleteMode = AutoCompleteMode.None;
            }
        }


        #region - - - GridView Events - - -
        private void EditorTextChanged(object sender, EventArgs e)
        {
            if (changedHandler != null)
            {
                changedHandler(grid, (EventArgs) e);
            }
        }
        private void RemoveButtonClick(object sender, EventArgs e)
        {
            if (grid.CurrentRow != null && !grid.CurrentRow.IsNewRow)
            {
                // Removes the row unless it is the first row and its name cell is empty. For
                // example, row 0 with a null name stays, while row 3 with a null name is removed.
                if (grid.CurrentRow.Index != 0 || grid.CurrentRow.Cells[0].Value != null)
                {
                    grid.Rows.Remove(grid.CurrentRow);

                    if (changedHandler != null)
                    {
                        changedHandler(grid, (EventArgs) e);
                    }
                }
            }

        }
        private void AddButtonClick(object sender, EventArgs e)
        {
            // The last row is the new-input placeholder while the grid allows adding rows. The
            // method scrolls to it, makes its name cell current and opens the editor.
            DataGridViewRow dataGridViewRow = grid.Rows[grid.Rows.Count - 1];
            dataGridViewRow.Visible = true;
            grid.FirstDisplayedScrollingRowIndex = dataGridViewRow.Index;
            dataGridViewRow.Selected = true;

            DataGridViewCell nameCell = dataGridViewRow.Cells[grid.Columns.IndexOf(nameColumn)];
            nameCell.Selected = true;
            grid.CurrentCell = nameCell;

            // Passing false means the editor opens without selecting the existing text.
            grid.BeginEdit(false);
        }
        private void GridCellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (changedHandler != null)
            {
                // After listeners are notified the echo labels are refreshed, which happens only
                // when a listener exists.
                changedHandler(grid, (EventArgs) e);

                this.GridSelectionChanged(null, null);
            }
        }
        #endregion

        #region - - - Form Event Handling - - -
        public void AddChangedListener(EventHandler handler)
        {
            changedHandler += handler;
        }
        #endregion
        /// <summary>
        /// Marks invalid names and may remove fully empty rows, as done in
        /// ValidatingGridView.ValidateRows.
        /// </summary>
        public void Validate(FormValidator validator)
        {
            grid.ValidateRows(validator);
        }
        private void GridSelectionChanged(object sender, EventArgs e)
        {
            if (grid.SelectedRows.Count > 0)
            {
                DataGridViewRow dataGridViewRow = grid.SelectedRows[0];
                if (dataGridViewRow != null)
                {
                    // Cells 0 and 1 are the name and value columns, in the order
                    // InitializeComponent adds them. A null value is shown as empty text.
                    object obj1 = dataGridViewRow.Cells[0].Value;
                    object obj2 = dataGridViewRow.Cells[1].Value;
                    nameLabel.Text = string.Format(StringTable.dor(),
                        (obj1 != null ? obj1.ToString() : string.Empty));
                    valueLabel.Text = string.Format(StringTable.doS(),
                        (obj2 != null ? obj2.ToString() : string.Empty));
                }
            }
        }

        public void Trigger()
        {
            // Clears all rows and both echo labels; the provider is not touched until SaveRows
            // runs.
            grid.Rows.Clear();
            this.nameLabel.Text = this.valueLabel.Text = string.Empty;
        }

        #region - - - Component Designer generated code - - -
        protected override void Dispose(bool disposing)
        {
            // Clean up any resources being used.
            if (disposing && this.components != null)
                this.components.Dispose();
            base.Dispose(disposing);
        }
        #region [ InitializeComponent() ]

        private void InitializeComponent()
        {
            this.addButton = new Button();
            this.removeButton = new Button();
            this.nameLabel = new Label();
            this.selectionGroupBox = new GroupBox();
            this.valueLabel = new Label();
            this.grid = new ValidatingGridView();
            this.nameColumn = new DataGridViewTextBoxColumn();
            this.valueColumn = new DataGridViewTextBoxColumn();
            this.selectionGroupBox.SuspendLayout();
            ((ISupportInitialize) this.grid).BeginInit();
            this.SuspendLayout();

            this.addButton.Anchor = (AnchorStyles) (AnchorStyles.Bottom | AnchorStyles.Left);
            this.addButton.Location = new Point(3, 550);
            this.addButton.Name = StringTable.kG();
            this.addButton.Size = new System.Drawing.Size(75, 23);
            this.addButton.TabIndex = 1;
            this.addButton.Text = StringTable.kg();
            this.addButton.UseVisualStyleBackColor = true;
            this.addButton.Click += this.AddButtonClick;

            this.removeButton.Anchor = (AnchorStyles) (AnchorStyles.Bottom | AnchorStyles.Left);
            this.removeButton.Location = new Point(84, 550);
            this.removeButton.Name = StringTable.dos();
            this.removeButton.Size = new System.Drawing.Size(75, 23);
            this.removeButton.TabIndex = 2;
            this.removeButton.Text = StringTable.kf();
            this.removeButton.UseVisualStyleBackColor = true;
            this.removeButton.Click += this.RemoveButtonClick;

            this.nameLabel.Anchor = (AnchorStyles) (AnchorStyles.Left);
            this.nameLabel.AutoSize = true;
            this.nameLabel.Location = new Point(6, 16);
            this.nameLabel.Name = StringTable.BYM();
            this.nameLabel.Size = new System.Drawing.Size(0, 13);
            this.nameLabel.TabIndex = 3;

            this.selectionGroupBox.Anchor =
                (AnchorStyles) (AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
            this.selectionGroupBox.Controls.Add(this.valueLabel);
            this.selectionGroupBox.Controls.Add(this.nameLabel);
            this.selectionGroupBox.Location = new Point(6, 484);
            this.selectionGroupBox.Name = StringTable.BAv();
            this.selectionGroupBox.Size = new System.Drawing.Size(274, 60);
            this.selectionGroupBox.TabIndex = 4;
            this.selectionGroupBox.TabStop = false;
            this.selectionGroupBox.Text = StringTable.MO();

            this.valueLabel.Anchor = (AnchorStyles) (AnchorStyles.Left);
            this.valueLabel.AutoSize = true;
            this.valueLabel.Location = new Point(6, 37);
            this.valueLabel.Name = StringTable.doT();
            this.valueLabel.Size = new System.Drawing.Size(0, 13);
            this.valueLabel.TabIndex = 4;

            this.grid.AllowUserToResizeRows = false;
            this.grid.Anchor = (AnchorStyles) (AnchorStyles.Top | AnchorStyles.Bottom |
                                              AnchorStyles.Left | AnchorStyles.Right);
            this.grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.grid.Columns.AddRange(this.nameColumn, this.valueColumn);
            this.grid.EditMode = DataGridViewEditMode.EditOnEnter;
            this.grid.Location = new Point(6, 3);
            this.grid.MultiSelect = false;
            this.grid.Name = StringTable.dot();
            this.grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.grid.Size = new System.Drawing.Size(274, 475);
            this.grid.TabIndex = 0;
            this.grid.CellEndEdit += this.GridCellEndEdit;
            this.grid.EditingControlShowing += this.GridEditingControlShowing;
            this.grid.SelectionChanged += this.GridSelectionChanged;

            this.nameColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.nameColumn.HeaderText = StringTable.lI();
            this.nameColumn.MaxInputLength = 255;
            this.nameColumn.Name = StringTable.doU();

            this.valueColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.valueColumn.HeaderText = StringTable.BAy();
            this.valueColumn.MaxInputLength = 255;
            this.valueColumn.Name = StringTable.dou();

            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = SystemColors.Control;
            this.Controls.Add(this.selectionGroupBox);
            this.Controls.Add(this.removeButton);
            this.Controls.Add(this.addButton);
            this.Controls.Add(this.grid);
            this.Name = StringTable.doV();
            this.Size = new System.Drawing.Size(283, 576);
            this.selectionGroupBox.ResumeLayout(false);
            this.selectionGroupBox.PerformLayout();
            ((ISupportInitialize) this.grid).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        #endregion
    }
}
