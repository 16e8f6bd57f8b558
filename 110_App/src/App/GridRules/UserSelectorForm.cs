/*
 * Shows a modal user picker: on Load it fetches all users through
 * RecordCommands.LoadAllAndResolve, builds a toolbar and a grid layout, binds the result table,
 * sizes the form to the row count and selects the row whose Id matches the Node entry. Moving the
 * grid's current row pushes that row into the DataRowEntry held in _rowEntry, so GetUserId reads
 * the chosen user's Id back from it after the dialog closes. Typing in the toolbar's search box
 * highlights rows whose user name contains the text and makes the first of them current.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.ToolBar;
using App.Adapters;
using App.Grid;
using App.Resources;
using CreditorRegistry;
using DataSync;
using Dialogs2;

namespace App.GridRules
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class UserSelectorForm : Form, INodeContainer
	{
		private System.ComponentModel.IContainer components;
		private SearchDialog _searchDialog;
		private DataRowEntry _rowEntry;
		private Control _owner;
		private QueryResult _users;
		private GridLayout _layout;
		private TextBoxTool _searchTool;

		public UserSelectorForm()
		{
			// The Load handler is attached before the designer code runs, so all setup that needs
			// the data waits until the form is shown.
			Load += new EventHandler(UserSelectorForm_Load);
			InitializeComponent();
		}

		/// <summary>
		/// The Load handler positions the form from _owner; this overload supplies it, while the
		/// parameterless one leaves it unset.
		/// </summary>
		public UserSelectorForm(Control owner) : this()
		{
			_owner = owner;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		internal virtual Button OkButton { get; set; }

		internal new virtual Button CancelButton { get; set; }

		internal virtual GridView SelectorGrid { get; set; }

		internal virtual Panel MainPanel { get; set; }

		internal virtual SmartToolBar SelectorToolbar { get; set; }

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			SelectorToolbar = new SmartToolBar(components);
			MainPanel = new Panel();
			SelectorGrid = new GridView();
			OkButton = new Button();
			CancelButton = new Button();
			((System.ComponentModel.ISupportInitialize)SelectorToolbar).BeginInit();
			MainPanel.SuspendLayout();
			SuspendLayout();
			//
			// SelectorToolbar
			//
			SelectorToolbar.BackColor = SystemColors.Control;
			SelectorToolbar.Font = new Font(StringTable.FormFontName(), 9.75f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
			SelectorToolbar.Location = new Point(0, 0);
			SelectorToolbar.Name = StringTable.UserSelectorToolbarName();
			SelectorToolbar.Size = new Size(384, 28);
			SelectorToolbar.TabIndex = 0;
			SelectorToolbar.TabStop = true;
			SelectorToolbar.Text = StringTable.UserSelectorToolbarName();
			//
			// MainPanel
			//
			MainPanel.Controls.Add(SelectorGrid);
			MainPanel.Dock = DockStyle.Fill;
			MainPanel.Location = new Point(0, 26);
			MainPanel.Name = StringTable.MainPanelName();
			MainPanel.Size = new Size(384, 539);
			MainPanel.TabIndex = 1;
			//
			// SelectorGrid
			//
			SelectorGrid.Dock = DockStyle.Fill;
			SelectorGrid.Location = new Point(0, 0);
			SelectorGrid.Name = StringTable.UserSelectorGridName();
			SelectorGrid.Size = new Size(384, 539);
			SelectorGrid.TabIndex = 1;
			//
			// OkButton
			//
			OkButton.DialogResult = DialogResult.OK;
			OkButton.FlatStyle = FlatStyle.System;
			OkButton.Location = new Point(0, 0);
			OkButton.Name = StringTable.OkButtonName();
			OkButton.Size = new Size(0, 0);
			OkButton.TabIndex = 2;
			OkButton.Text = StringTable.ButtonText();
			//
			// CancelButton
			//
			CancelButton.DialogResult = DialogResult.Cancel;
			CancelButton.FlatStyle = FlatStyle.System;
			CancelButton.Location = new Point(0, 0);
			CancelButton.Name = StringTable.CancelButtonName();
			CancelButton.Size = new Size(0, 0);
			CancelButton.TabIndex = 1;
			CancelButton.Text = StringTable.ButtonText();
			//
			// UserSelectorForm
			//
			AcceptButton = OkButton;
			AutoScaleBaseSize = new Size(5, 14);
			base.CancelButton = CancelButton;
			AutoSize = true;
			ClientSize = new Size(400, 300);
			Controls.Add(CancelButton);
			Controls.Add(OkButton);
			Controls.Add(MainPanel);
			Controls.Add(SelectorToolbar);
			Font = new Font(StringTable.FormFontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.UserSelectorFormName();
			ShowInTaskbar = false;
			Text = StringTable.UserSelectorFormText();
			((System.ComponentModel.ISupportInitialize)SelectorToolbar).EndInit();
			MainPanel.ResumeLayout(false);
			ResumeLayout(false);
		}

		public IPathResolver Children
		{
			get { return _searchDialog; }
			// The setters cast, so only a SearchDialog or a DataRowEntry is accepted; Load
			// replaces both fields with fresh instances anyway.
			set { _searchDialog = (SearchDialog)value; }
		}

		public IDataTableSource Node
		{
			get { return _rowEntry; }
			set { _rowEntry = (DataRowEntry)value; }
		}

		public Guid GetUserId
		{
			get { return ((DataRowEntry)Node).GetEntry().Id; }
		}

		private void UserSelectorForm_Load(object sender, EventArgs e)
		{
			_searchDialog = new SearchDialog(this);
			_rowEntry = new DataRowEntry(this);
			_users = RecordCommands.LoadAllAndResolve();
			InitializeToolbar();
			InitializeGrid();
			SelectorGrid.BindData(_layout, Children, _users.Table, false);
			SelectorGrid.RefreshLayout();
			AdjustHeight();
			SelectCurrentUser();
			// PointToScreen turns the owner's client point into screen coordinates, so the form's
			// left edge sits 400 px left of the owner's right side; an owner 1000 px wide gives
			// the client point (600, 0).
			DesktopLocation = _owner.PointToScreen(new Point(_owner.Width - 400, 0));
		}

		private void InitializeToolbar()
		{
			// Items come from _searchDialog, so Load must create it before this call.
			ToolBarBuilder.PopulateToolBar(SelectorToolbar, _searchDialog.Items, this, new ImageResources().GetType());
			// The cast assumes the tool under this key is a TextBoxTool; it is stretched to the
			// toolbar width minus 4.
			_searchTool = (TextBoxTool)SelectorToolbar.Items[StringTable.SearchToolKey()];
			_searchTool.Width = SelectorToolbar.Width - 4;
			_searchTool.VirtualTextBox.TextChanged += new EventHandler(SearchTool_TextChanged);
		}

		private void InitializeGrid()
		{
			SelectorGrid.ShowLoading();
			CreateLayout();
			ConfigureGrid();
			SelectorGrid.HideLoading();
		}

		private void AdjustHeight()
		{
			// Each row counts as 33 px plus the toolbar height and 8 px, so 10 rows under a 28 px
			// toolbar give a client height of 330 + 28 + 8 = 366.
			int rowsHeight = 33 * SelectorGrid.Grid.DataRows.Count;
			ClientSize = new Size(ClientSize.Width, SelectorToolbar.Height + rowsHeight + 8);
			SelectorGrid.Grid.Columns[1].Width = SelectorGrid.Grid.Columns[1].Width - 15;
		}

		private void SelectCurrentUser()
		{
			foreach (Xceed.Grid.DataRow row in SelectorGrid.Grid.DataRows)
			{
				object value = row.Cells[StringTable.UserIdField()].Value;
				// A null Id cell is treated as Guid.Empty; the first matching row is selected and
				// scrolled to, and with no match the selection stays as it is.
				Guid id = value == null ? default(Guid) : (Guid)value;
				if (id == ((DataRowEntry)Node).GetEntry().Id)
				{
					SelectorGrid.Grid.SelectedRows.Clear();
					SelectorGrid.Grid.SelectedRows.Add(row);
					SelectorGrid.Grid.CurrentRow = row;
					row.BringIntoView();
					return;
				}
			}
		}

		private void SearchTool_TextChanged(object sender, EventArgs e)
		{
			// Highlighting is reset on every keystroke, so text that is empty or only spaces
			// leaves all rows plain and the current row unchanged.
			ClearHighlight();
			if (_searchTool.VirtualTextBox.Text.Trim() != string.Empty)
			{
				ArrayList matches = new ArrayList();
				foreach (Xceed.Grid.DataRow row in SelectorGrid.Grid.DataRows)
				{
					// The match is case-insensitive and uses the cell's painted text, so "ann"
					// matches "JOANNA"; the untrimmed search text is used here.
					if (row.Cells[StringTable.UserNameField()].GetTextToPaint().ToUpper().IndexOf(_searchTool.VirtualTextBox.Text.ToUpper()) != -1)
					{
						row.BackColor = SystemColors.Highlight;
						row.ForeColor = SystemColors.ActiveCaptionText;
						matches.Add(row);
					}
				}
				SelectFirstMatch(matches);
			}
		}

		private void ClearHighlight()
		{
			foreach (Xceed.Grid.DataRow row in SelectorGrid.Grid.DataRows)
			{
				row.BackColor = SystemColors.Window;
				row.ForeColor = SystemColors.ControlText;
			}
		}

		private void CreateLayout()
		{
			_layout = new GridLayout(StringTable.UserSelectorLayoutKey(), StringTable.DefaultSection(), StringTable.DefaultSection(), true);
			GridColumnBuilder.CreateColumn(_layout, StringTable.SortOrderField(), StringTable.SortOrderTitle(), 100, true, true);
			// This column still drives the ascending row order, but its MaxWidth is set to 0.
			_layout.FindColumn(StringTable.SortOrderField()).MaxWidth = 0;
			_layout.FindColumn(StringTable.SortOrderField()).SortDirection = Xceed.Grid.SortDirection.Ascending;
			GridColumnBuilder.CreateColumn(_layout, StringTable.UserNameField(), StringTable.UserNameTitle(), 300, true, true);
			// The Id column has width 0; SelectCurrentUser still reads this field to find the
			// current user's row.
			GridColumnBuilder.CreateColumn(_layout, StringTable.UserIdField(), StringTable.UserIdTitle(), 0, true, false);
		}

		private void ConfigureGrid()
		{
			SelectorGrid.Grid.AllowCellNavigation = false;
			SelectorGrid.Grid.Font = new Font(StringTable.FormFontName(), 9.75f, FontStyle.Regular, GraphicsUnit.Point, (byte)204);
			SelectorGrid.Grid.GridLineBackColor = Color.WhiteSmoke;
			SelectorGrid.Grid.GridLineColor = Color.WhiteSmoke;
			SelectorGrid.Grid.ReadOnly = true;
			SelectorGrid.Grid.RowSelectorPane.Visible = false;
			SelectorGrid.Grid.RowSelectorPane.Width = 0;
			SelectorGrid.Grid.SelectionMode = SelectionMode.One;
			SelectorGrid.Grid.ShowTreeLines = false;
			SelectorGrid.Grid.BorderStyle = BorderStyle.None;
			SelectorGrid.Grid.FixedHeaderRows.Clear();
			// The handler is hooked before BindData runs in Load, so the selection made by
			// SelectCurrentUser already reaches _rowEntry.
			SelectorGrid.Grid.CurrentRowChanged += new EventHandler(Grid_CurrentRowChanged);
		}

		private void Grid_CurrentRowChanged(object sender, EventArgs e)
		{
			if (SelectorGrid.Grid.CurrentRow == null)
			{
				_rowEntry.SetRow(null);
				return;
			}
			_rowEntry.SetRow((Xceed.Grid.DataRow)SelectorGrid.Grid.CurrentRow);
		}

		private void SelectFirstMatch(ArrayList matches)
		{
			if (matches.Count != 0)
			{
				// The current row is set first, which raises CurrentRowChanged and updates
				// _rowEntry; then the row is made the only selection and scrolled to the top.
				SelectorGrid.Grid.CurrentRow = (Xceed.Grid.DataRow)matches[0];
				SelectorGrid.Grid.SelectedRows.Clear();
				SelectorGrid.Grid.SelectedRows.Add(SelectorGrid.Grid.CurrentRow);
				SelectorGrid.Grid.FirstVisibleRow = SelectorGrid.Grid.CurrentRow;
			}
		}
	}
}
