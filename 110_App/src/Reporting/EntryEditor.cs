/*
 * Edits the item list and name of one NamedGroup, showing each item as a grid row of owner,
 * rendered content and state. AttachNameValidator ties it to an EntryListControl: an operation
 * request runs HandleLoad, which takes the group, edit mode and balance source from the event and
 * fills the grid. Add and edit open a SelectionDialog, and ApplyNode writes the result into both
 * the group's Items and the grid, using a grid row's Index as the Items position. Save validates
 * the name and stores the group by edit mode; save and close raise the submitted notification.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xceed.Grid;
using App.Controls2;
using AmaCore;
using App.Resources;
using App.Storage;

namespace Reporting
{
    public class EntryEditor : UserControl
    {
        public delegate void TextSubmittedHandler(object sender, TextEventArgs e);

        public delegate void EntryChangedHandler(object sender, EntryChangedEventArgs e);

        public delegate void IndexChangedHandler(object sender, IndexEventArgs e);

        private GridControl entriesGrid;

        private Column ownerColumn;

        private Column contentColumn;

        private DataRow dataRowTemplate;

        private ColumnManagerRow columnManagerRow;

        private ColumnManagerCell ownerHeaderCell;

        private ColumnManagerCell contentHeaderCell;

        private System.ComponentModel.Container components;

        private Button deleteButton;

        private Button editButton;

        private Button addButton;

        private NamedGroup group;

        private TextBox nameTextBox;

        private Label nameLabel;

        private Button saveButton;

        /// <summary>
        /// Set by any add, replace, delete or clear; cleared by save and close, and checked by
        /// ConfirmSaveOnLeave.
        /// </summary>
        private bool hasChanges;

        private Button clearButton;

        private Button closeButton;

        private Column stateColumn;

        private ColumnManagerCell stateHeaderCell;

        private DataCell stateCell;

        private EntryListControl entryList;

        private object dialogContext;

        /// <summary>
        /// Copied from the load event; picks which store method SaveEntry calls and whether an
        /// unchanged name passes the uniqueness check.
        /// </summary>
        private FilterLevel editMode;

        private DataCell contentCell;

        private DataCell ownerCell;

        private TextSubmittedHandler submitted;

        /// <summary>
        /// Set by HandleLoad; Store and SourceTitle read it, so validation and saving need a load
        /// first.
        /// </summary>
        private IBalanceSource source;

        internal bool HasChanges
        {
            get { return hasChanges; }
            set { hasChanges = value; }
        }

        /// <summary>
        /// The loaded group's Items list, or null before any group is loaded.
        /// </summary>
        private System.Collections.ArrayList GroupItems
        {
            get
            {
                if (group != null)
                {
                    return group.Items;
                }

                return null;
            }
        }

        internal void AttachNameValidator(EntryListControl list)
        {
            list.AddOperationRequested(HandleLoad);
            list.AddEntriesChanged(HideEditor);
            list.AddCancelled(ConfirmSaveOnLeave);
            entryList = list;
        }

        internal object DialogContext
        {
            set { dialogContext = value; }
        }

        internal FilterLevel EditMode
        {
            get { return editMode; }
            set { editMode = value; }
        }

        internal string EnteredName
        {
            get { return nameTextBox.Text; }
        }

        /// <summary>
        /// Adds a handler without a lock: the loop combines with the value last read and publishes
        /// only if the field still holds it, retrying with the newer value otherwise, so concurrent
        /// adds or removes are not lost.
        /// </summary>
        public void AddSubmitted(TextSubmittedHandler handler)
        {
            TextSubmittedHandler current = submitted;
            TextSubmittedHandler previous;
            do
            {
                previous = current;
                TextSubmittedHandler combined = (TextSubmittedHandler)Delegate.Combine(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref submitted, combined, previous);
            } while (current != previous);
        }

        public void RemoveSubmitted(TextSubmittedHandler handler)
        {
            TextSubmittedHandler current = submitted;
            TextSubmittedHandler previous;
            do
            {
                previous = current;
                TextSubmittedHandler reduced = (TextSubmittedHandler)Delegate.Remove(previous, handler);
                current = System.Threading.Interlocked.CompareExchange(ref submitted, reduced, previous);
            } while (current != previous);
        }

        private SettingsStore Store
        {
            get { return source.GetSource(); }
        }

        private string SourceTitle
        {
            get { return source.GetTitle(); }
        }

        /// <summary>
        /// -1 means no row is targeted, so the next WriteRow and ApplyNode append; otherwise it is
        /// the grid row and Items position to replace.
        /// </summary>
        private int selectedIndex = -1;

        /// <summary>
        /// The grid library's licence key is assigned before InitializeComponent creates the grid
        /// objects.
        /// </summary>
        public EntryEditor()
        {
            Xceed.Grid.Licenser.LicenseKey = StringTable.GridLicenseKey();
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Prompts only when there are unsaved changes and the group still has items; the question
        /// ends with the group's label.
        /// </summary>
        protected void ConfirmSaveOnLeave(object sender, EventArgs e)
        {
            if (HasChanges && GroupItems.Count != 0 && MessageDisplay.ConfirmYesNo(this, StringTable.SaveChangesQuestion() + group.Label))
            {
                SaveEntry();
            }
        }

        public void HandleLoad(object sender, EntryActionEventArgs e)
        {
            // Reset first so every WriteRow in the loop appends a new row instead of overwriting
            // one.
            SelectedIndex = -1;
            group = e.TargetEntry;
            EditMode = e.Operation;
            source = e.Context;
            entriesGrid.BeginInit();
            entriesGrid.DataRows.Clear();
            foreach (BaseNode node in GroupItems)
            {
                WriteRow(node);
            }

            entriesGrid.EndInit();
            ResizeColumns(null, null);
            if (GroupItems.Count == 0)
            {
                DisableActions();
            }

            nameTextBox.Text = group.Label;
            Visible = true;
            Focus();
        }

        public void HideEditor(object sender, EventArgs e)
        {
            Visible = false;
        }

        /// <summary>
        /// With SelectedIndex -1 a new row is added, otherwise the existing row at that index is
        /// edited in place. Cells 0, 1 and 2 match the owner, content and state cells in the order
        /// they were added to the row template.
        /// </summary>
        private void WriteRow(BaseNode node)
        {
            entriesGrid.BeginInit();
            DataRow row = null;
            if (SelectedIndex == -1)
            {
                row = entriesGrid.DataRows.AddNew();
            }
            else
            {
                row = entriesGrid.DataRows[SelectedIndex];
                row.BeginEdit();
            }

            ((CellRow)row).Cells[0].Value = node.Owner();
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            node.Render(text);
            ((CellRow)row).Cells[1].Value = text.ToString();
            ((CellRow)row).Cells[2].Value = node.StateText();
            row.EndEdit();
            entriesGrid.EndInit();
        }

        private void DisableActions()
        {
            SelectedIndex = -1;
            SetActionsEnabled(false);
        }

        private void EnableActions()
        {
            SetActionsEnabled(true);
        }

        private void SetActionsEnabled(bool enabled)
        {
            clearButton.Enabled = enabled;
            deleteButton.Enabled = enabled;
            editButton.Enabled = enabled;
            saveButton.Enabled = enabled;
        }

        internal int SelectedIndex
        {
            get { return selectedIndex; }
            set { selectedIndex = value; }
        }

        public void SelectCurrentRow()
        {
            SelectedIndex = (entriesGrid.CurrentRow as DataRow).Index;
        }

        /// <summary>
        /// Columns and template cells are added in owner, content, state order, which WriteRow's
        /// cell indexes rely on; VisibleIndex shows state first on screen, and rows sort by owner
        /// ascending. A double-click on the grid control itself runs add, one on a row or cell runs
        /// edit.
        /// </summary>
        private void InitializeComponent()
        {
            entriesGrid = new GridControl();
            ownerColumn = new Column();
            contentColumn = new Column();
            stateColumn = new Column();
            dataRowTemplate = new DataRow();
            ownerCell = new DataCell();
            contentCell = new DataCell();
            stateCell = new DataCell();
            columnManagerRow = new ColumnManagerRow();
            stateHeaderCell = new ColumnManagerCell();
            ownerHeaderCell = new ColumnManagerCell();
            contentHeaderCell = new ColumnManagerCell();
            deleteButton = new Button();
            editButton = new Button();
            addButton = new Button();
            nameTextBox = new TextBox();
            nameLabel = new Label();
            saveButton = new Button();
            clearButton = new Button();
            closeButton = new Button();
            ((System.ComponentModel.ISupportInitialize)entriesGrid).BeginInit();
            ((System.ComponentModel.ISupportInitialize)dataRowTemplate).BeginInit();
            ((System.ComponentModel.ISupportInitialize)columnManagerRow).BeginInit();
            SuspendLayout();
            entriesGrid.AllowCellNavigation = false;
            entriesGrid.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            entriesGrid.BorderStyle = BorderStyle.FixedSingle;
            entriesGrid.Columns.Add(ownerColumn);
            entriesGrid.Columns.Add(contentColumn);
            entriesGrid.Columns.Add(stateColumn);
            entriesGrid.DataRowTemplate = dataRowTemplate;
            entriesGrid.FixedHeaderRows.Add(columnManagerRow);
            entriesGrid.GridLineBackColor = SystemColors.Control;
            entriesGrid.GridLineColor = SystemColors.ControlDark;
            entriesGrid.Location = new Point(10, 69);
            entriesGrid.Name = StringTable.EntriesGridName();
            entriesGrid.ReadOnly = true;
            ((GridElement)(entriesGrid.RowSelectorPane)).Visible = false;
            entriesGrid.ScrollBars = GridScrollBars.Vertical;
            entriesGrid.SelectionMode = SelectionMode.One;
            entriesGrid.Size = new Size(480, 287);
            entriesGrid.SortedColumns.AddRange(new Column[] {ownerColumn});
            entriesGrid.TabIndex = 5;
            entriesGrid.Title = StringTable.EmptyText();
            entriesGrid.TreeLineColor = SystemColors.ControlDark;
            entriesGrid.UIStyle = Xceed.UI.UIStyle.WindowsClassic;
            entriesGrid.DoubleClick += OnAddClick;
            ownerColumn.SortDirection = SortDirection.Ascending;
            ownerColumn.Title = StringTable.OwnerColumnTitle();
            ownerColumn.VisibleIndex = 1;
            ownerColumn.Width = 257;
            ownerColumn.Initialize(StringTable.OwnerColumnKey(),typeof(string));
            contentColumn.SortDirection = SortDirection.None;
            contentColumn.Title = StringTable.ContentColumnTitle();
            contentColumn.VisibleIndex = 2;
            contentColumn.Width = 458;
            contentColumn.Initialize(StringTable.ContentColumnKey(),typeof(string));
            stateColumn.SortDirection = SortDirection.None;
            stateColumn.Title = StringTable.StateColumnTitle();
            stateColumn.VisibleIndex = 0;
            stateColumn.Width = 66;
            stateColumn.Initialize(StringTable.StateColumnKey(),typeof(string));
            dataRowTemplate.AutoHeightMode = AutoHeightMode.AllContent;
            ((CellRow)(dataRowTemplate)).Cells.Add(ownerCell);
            ((CellRow)(dataRowTemplate)).Cells.Add(contentCell);
            ((CellRow)(dataRowTemplate)).Cells.Add(stateCell);
            dataRowTemplate.DoubleClick += OnEditClick;
            ownerCell.BackColor = SystemColors.Window;
            ownerCell.Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular,
                GraphicsUnit.Point, ((byte)(204)));
            ownerCell.ForeColor = SystemColors.WindowText;
            ownerCell.ReadOnly = true;
            ownerCell.DoubleClick += OnEditClick;
            ownerCell.Initialize(StringTable.OwnerColumnKey());
            contentCell.BackColor = SystemColors.Window;
            contentCell.Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular,
                GraphicsUnit.Point, ((byte)(204)));
            contentCell.ForeColor = SystemColors.WindowText;
            contentCell.ReadOnly = true;
            contentCell.DoubleClick += OnEditClick;
            contentCell.Initialize(StringTable.ContentColumnKey());
            stateCell.DoubleClick += OnEditClick;
            stateCell.Initialize(StringTable.StateColumnKey());
            ((CellRow)(columnManagerRow)).Cells.Add(stateHeaderCell);
            stateHeaderCell.Initialize(StringTable.StateColumnKey());
            deleteButton.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            deleteButton.FlatStyle = FlatStyle.System;
            deleteButton.Location = new Point(242, 39);
            deleteButton.Name = StringTable.DeleteButtonName();
            deleteButton.Size = new Size(113, 23);
            deleteButton.TabIndex = 3;
            deleteButton.Text = StringTable.DeleteButtonText();
            deleteButton.Click += OnDeleteClick;
            editButton.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            editButton.FlatStyle = FlatStyle.System;
            editButton.Location = new Point(126, 39);
            editButton.Name = StringTable.EditButtonName();
            editButton.Size = new Size(113, 23);
            editButton.TabIndex = 2;
            editButton.Text = StringTable.EditButtonText();
            editButton.Click += OnEditClick;
            addButton.FlatStyle = FlatStyle.System;
            addButton.Location = new Point(10, 39);
            addButton.Name = StringTable.AddButtonName();
            addButton.Size = new Size(113, 23);
            addButton.TabIndex = 1;
            addButton.Text = StringTable.AddButtonText();
            addButton.Click += OnAddClick;
            nameTextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            nameTextBox.Location = new Point(136, 10);
            nameTextBox.MaxLength = 100;
            nameTextBox.Name = StringTable.NameTextBoxName();
            nameTextBox.Size = new Size(352, 21);
            nameTextBox.TabIndex = 0;
            nameTextBox.Text = StringTable.EmptyText();
            nameLabel.FlatStyle = FlatStyle.System;
            nameLabel.Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Bold,
                GraphicsUnit.Point, ((byte)(204)));
            nameLabel.Location = new Point(10, 10);
            nameLabel.Name = StringTable.NameLabelName();
            nameLabel.Size = new Size(121, 23);
            nameLabel.TabIndex = 18;
            nameLabel.Text = StringTable.NameLabelText();
            saveButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            saveButton.FlatStyle = FlatStyle.System;
            saveButton.Location = new Point(80, 363);
            saveButton.Name = StringTable.SaveButtonName();
            saveButton.Size = new Size(200, 23);
            saveButton.TabIndex = 6;
            saveButton.Text = StringTable.SaveButtonText();
            saveButton.Click += OnSaveClick;
            clearButton.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            clearButton.FlatStyle = FlatStyle.System;
            clearButton.Location = new Point(378, 39);
            clearButton.Name = StringTable.ClearButtonName();
            clearButton.Size = new Size(113, 23);
            clearButton.TabIndex = 4;
            clearButton.Text = StringTable.ClearButtonText();
            clearButton.Click += OnClearClick;
            closeButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            closeButton.FlatStyle = FlatStyle.System;
            closeButton.Location = new Point(291, 363);
            closeButton.Name = StringTable.CloseButtonName();
            closeButton.Size = new Size(200, 23);
            closeButton.TabIndex = 7;
            closeButton.Text = StringTable.CloseButtonText();
            closeButton.Click += OnCloseClick;
            Controls.Add(closeButton);
            Controls.Add(clearButton);
            Controls.Add(saveButton);
            Controls.Add(nameTextBox);
            Controls.Add(deleteButton);
            Controls.Add(editButton);
            Controls.Add(addButton);
            Controls.Add(entriesGrid);
            Controls.Add(nameLabel);
            Font = new Font(StringTable.DefaultFontName(), 8.25f, FontStyle.Regular,
                GraphicsUnit.Point, ((byte)(204)));
            Name = StringTable.EntryEditorName();
            Size = new Size(500, 400);
            ((System.ComponentModel.ISupportInitialize)entriesGrid).EndInit();
            ((System.ComponentModel.ISupportInitialize)dataRowTemplate).EndInit();
            ((System.ComponentModel.ISupportInitialize)columnManagerRow).EndInit();
            ResumeLayout(false);
        }

        /// <summary>
        /// Resets the target index and change flag only after a successful save, then sends the
        /// entered name to submitted handlers.
        /// </summary>
        private void OnSaveClick(object sender, EventArgs e)
        {
            if (!SaveEntry())
            {
                return;
            }

            SelectedIndex = -1;
            HasChanges = false;
            submitted(this, new TextEventArgs(nameTextBox.Text));
        }

        /// <summary>
        /// Passes when the store reports the name unique for this source title and the list holds
        /// no local entry of that name, or, in Simple mode, when the name equals the group's
        /// current label.
        /// </summary>
        private bool ValidateUniqueName()
        {
            if ((Store.IsUnique(SourceTitle, nameTextBox.Text) && !entryList.ContainsLocalEntry(nameTextBox.Text)) || (group.Label == nameTextBox.Text && EditMode == FilterLevel.Simple))
            {
                return true;
            }

            MessageDisplay.ShowWarning(this, StringTable.NameNotUniqueMessage() + Environment.NewLine + StringTable.CorrectInputHint());
            return false;
        }

        /// <summary>
        /// Rejects any name containing the local marker, the string EntryDetailsPanel puts before
        /// selected titles.
        /// </summary>
        private bool ValidateNoMarker()
        {
            if (nameTextBox.Text.IndexOf(StringTable.LocalMarker()) == -1)
            {
                return true;
            }

            MessageDisplay.ShowWarning(this, StringTable.NameHasMarkerMessage() + Environment.NewLine + StringTable.CorrectInputHint());
            return false;
        }

        /// <summary>
        /// Whitespace counts as empty: a name of only spaces trims to an empty string and is
        /// rejected.
        /// </summary>
        private bool ValidateNotEmpty()
        {
            if (nameTextBox.Text.Trim() != string.Empty)
            {
                return true;
            }

            MessageDisplay.ShowWarning(this, StringTable.NameEmptyMessage() + Environment.NewLine + StringTable.CorrectInputHint());
            return false;
        }

        /// <summary>
        /// The three checks run in this order and stop at the first failure, so at most one warning
        /// appears.
        /// </summary>
        private bool SaveEntry()
        {
            if (!ValidateNotEmpty())
            {
                return false;
            }

            if (!ValidateNoMarker())
            {
                return false;
            }

            if (!ValidateUniqueName())
            {
                return false;
            }

            // The label is written to the group before the store call, so it stays changed even
            // when the store returns false. Simple mode also passes the previous label to
            // AddEntryWithAlias; any mode other than the three returns false without storing.
            FilterLevel mode = EditMode;
            switch (mode)
            {
                case FilterLevel.Simple:
                {
                    string previousLabel = group.Label;
                    group.Label = nameTextBox.Text;
                    return this.Store.AddEntryWithAlias(SourceTitle, previousLabel, (group));
                }
                case FilterLevel.None:
                {
                    group.Label = nameTextBox.Text;
                    return this.Store.AddEntry(SourceTitle, (group));
                }
                case FilterLevel.Advanced:
                {
                    group.Label = nameTextBox.Text;
                    return this.Store.AddEntryWithPrimary(SourceTitle, (group));
                }
                default:
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// New items are allowed only while PendingCount is below 3; at 3 or more a warning is
        /// shown. The -1 index makes ApplyNode append.
        /// </summary>
        private void OnAddClick(object sender, EventArgs e)
        {
            if (group.PendingCount() < 3)
            {
                SelectedIndex = -1;
                OpenNodeDialog(SelectedIndex);
                return;
            }

            MessageDisplay.ShowWarning(this, StringTable.ItemLimitMessage());
        }

        /// <summary>
        /// Appending also enables the action buttons, which DisableActions turned off when the
        /// group was empty. WriteRow uses the same SelectedIndex, keeping the Items position and
        /// grid row in step.
        /// </summary>
        private void ApplyNode(BaseNode node)
        {
            if (SelectedIndex == -1)
            {
                GroupItems.Add(node);
                SetActionsEnabled(true);
            }
            else
            {
                GroupItems[SelectedIndex] = node;
            }

            WriteRow(node);
            ResizeColumns(null, null);
            HasChanges = true;
        }

        /// <summary>
        /// Reached from the edit button and from double-clicks on rows and cells; with no current
        /// row it does nothing.
        /// </summary>
        private void OnEditClick(object sender, EventArgs e)
        {
            if (entriesGrid.CurrentRow != null)
            {
                SelectedIndex = (entriesGrid.CurrentRow as DataRow).Index;
                OpenNodeDialog(SelectedIndex);
            }
        }

        /// <summary>
        /// The last argument tells the dialog whether fewer than 3 items are pending; only an OK
        /// result is applied, so a cancel changes nothing.
        /// </summary>
        private void OpenNodeDialog(int index)
        {
            SelectionDialog dialog = new SelectionDialog(group, index, dialogContext, group.PendingCount() < 3);
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                ApplyNode(dialog.GetResult());
            }
        }

        private void OnDeleteClick(object sender, EventArgs e)
        {
            DataRow row = entriesGrid.CurrentRow as DataRow;
            if (row != null)
            {
                // Items is trimmed at the row's index before the row leaves the grid, while that
                // index still refers to it.
                GroupItems.RemoveAt(row.Index);
                row.Remove();
                ResizeColumns(null, null);
                HasChanges = true;
            }

            if (GroupItems.Count == 0)
            {
                DisableActions();
            }
        }

        /// <summary>
        /// Splits the grid's display width 16% to state, 42% to owner and the rest to content, so
        /// the three sum to the full width. For a width of 480: state 76.8 rounds to 77, owner
        /// 201.6 to 202, content 480 - 202 - 77 = 201.
        /// </summary>
        private void ResizeColumns(object sender, EventArgs e)
        {
            stateColumn.Width = Convert.ToInt32(entriesGrid.DisplayRectangle.Width * 0.16);
            ownerColumn.Width = Convert.ToInt32(entriesGrid.DisplayRectangle.Width * 0.42);
            contentColumn.Width = entriesGrid.DisplayRectangle.Width - ownerColumn.Width - stateColumn.Width;
            foreach (Column column in entriesGrid.Columns)
            {
                column.ReadOnly = true;
            }
        }

        /// <summary>
        /// Drops the change flag without saving; RaiseSubmitted then enables the action buttons and
        /// notifies with the current name.
        /// </summary>
        private void OnCloseClick(object sender, EventArgs e)
        {
            SelectedIndex = -1;
            HasChanges = false;
            RaiseSubmitted();
        }

        /// <summary>
        /// Acts only when the grid has rows; clears both the group's Items and the grid, then
        /// disables the actions.
        /// </summary>
        private void OnClearClick(object sender, EventArgs e)
        {
            if (entriesGrid.DataRows.Count != 0)
            {
                GroupItems.Clear();
                entriesGrid.DataRows.Clear();
                ResizeColumns(null, null);
                DisableActions();
                HasChanges = true;
            }
        }

        private void RaiseSubmitted()
        {
            EnableActions();
            submitted(this, new TextEventArgs(nameTextBox.Text));
        }
    }
}
