/*
 * Shows a list of StatefulRuleSet items in an Xceed grid with a decision column and two data
 * columns, and colours each decision by its state. Decisions can be changed one at a time through
 * a dialog, or in bulk through a popup menu applied to the selected rows. LoadItems binds the
 * list, hooks double-click on every cell, then lays out the columns. Every edit path ends in
 * ApplyColumnSettings, which re-titles the columns, reapplies fonts and colours, and updates the
 * total and unresolved counters. Items are looked up by grid row position, so the grid's DataRows
 * must stay in the list's order.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Xceed.Grid;

using App.Resources;

namespace App.Access
{
	public class MergeDecisionPanel : System.Windows.Forms.UserControl
	{
		public GridControl ResultGrid;

		Xceed.Grid.DataRow dataRowTemplate;
		Xceed.Grid.VisualGridElementStyle dataRowStyle;
		ColumnManagerRow columnManagerRow;
		System.Windows.Forms.LinkLabel decisionLink;
		System.Windows.Forms.LinkLabel actionsLink;

		// Required designer variable.
		private System.ComponentModel.Container components = null;

		System.Collections.ArrayList items;

		/// <summary>
		/// Used by UpdateColors: DecidedColor for rows that are not Unresolved; for Unresolved
		/// rows, MatchedColor or UnmatchedColor depending on RuleSet.AllMatch.
		/// </summary>
		protected static Color UnmatchedColor = Color.FromArgb(0xFF, 0, 0);
		protected static Color DecidedColor = Color.FromArgb(0, 0x80, 0);
		protected static Color MatchedColor = Color.FromArgb(0, 0, 0xFF);

		private System.Windows.Forms.Label allRowsLabel;
		private System.Windows.Forms.TextBox allRowsCountTextBox;
		private System.Windows.Forms.Label unresolvedRowsLabel;
		private System.Windows.Forms.TextBox unresolvedRowsCountTextBox;
		private System.Windows.Forms.LinkLabel filterLink;
		private System.Windows.Forms.Label selectedRowsLabel;
		private System.Windows.Forms.TextBox selectedRowsCountTextBox;

		/// <summary>
		/// Grid width at the last layout. OnGridSizeChanged subtracts it from the new width to get
		/// only the change to distribute.
		/// </summary>
		int lastGridWidth;

		private const string OldObjectNameField = "OldObjectName";
		private const string MergedObjectNameField = "MergedObjectName";
		private const string DecisionTextField = "DecisionText";
		
		public MergeDecisionPanel()
		{
			// The licence key is set before InitializeComponent because that call constructs the
			// GridControl.
			Xceed.Grid.Licenser.LicenseKey = StringTable.GridLicenseKey();

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			lastGridWidth = ResultGrid.Size.Width;
			// The link texts start with a down arrow; SetExpandedArrows swaps it for a filled
			// triangle.
			filterLink.Text = String.Format(StringTable.FilterLinkFormat(), '↓'.ToString());
			actionsLink.Text = String.Format(StringTable.ActionsLinkFormat(), '↓'.ToString());
		}

		public void SetExpandedArrows()
		{
			filterLink.Text = String.Format(StringTable.FilterLinkFormat(), '▼'.ToString());
			actionsLink.Text = String.Format(StringTable.ActionsLinkFormat(), '▼'.ToString());
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		public void LoadItems(System.Collections.ArrayList list)
		{
			// The list is kept as well as bound because later methods cast items[i] to
			// StatefulRuleSet by row position, so every element must be of that type.
			items = list;
			ResultGrid.DataSource = items;
			// Handlers are attached to the cells of the rows that exist at this point, so this
			// must follow the DataSource assignment.
			AttachCellHandlers();
			UpdateLayout();
		}

		void UpdateLayout()
		{
			ApplyColumnSettings();
			ResizeColumns();
		}

		public void ApplyColumnSettings()
		{
			foreach (Column column in ResultGrid.Columns)
			{
				string fieldName = column.FieldName;
				// Columns are matched by field name. The visible order becomes decision, first,
				// second, and any other field is hidden.
				if (fieldName == StringTable.FirstColumnField())
				{
					column.Title = StringTable.FirstColumnTitle();
					column.VisibleIndex = 1;
				}
				else if (fieldName == StringTable.SecondColumnField())
				{
					column.Title = StringTable.SecondColumnTitle();
					column.VisibleIndex = 2;
				}
				else if (fieldName == StringTable.DecisionColumnField())
				{
					column.Title = StringTable.DecisionColumnTitle();
					column.VisibleIndex = 0;
				}
				else
				{
					column.Visible = false;
				}
			}

			// Fonts and colours are reapplied after titling because they read each item's current
			// State, which edits may have changed.
			UpdateFonts();
			ResultGrid.Refresh();
			UpdateColors();
		}

		void ResizeColumns()
		{
			const int decisionWidth = 150;
			lastGridWidth = ResultGrid.Width;
			// Example: a grid width of 624 and a 20-pixel row selector give (624 - 20 - 23 - 150)
			// / 2 = 215. Integer division drops an odd pixel, and every non-decision column,
			// including hidden ones, gets this width.
			int otherWidth = (lastGridWidth - ResultGrid.RowSelectorPane.Width - 23 - decisionWidth) / 2;

			foreach (Xceed.Grid.Column column in ResultGrid.Columns)
			{
				column.Width = (column.FieldName == StringTable.DecisionColumnField()) ? decisionWidth : otherWidth;
			}
		}

		void AttachCellHandlers()
		{
			foreach (DataRow row in ResultGrid.DataRows)
			{
				foreach (Cell cell in row.Cells)
				{
					cell.DoubleClick +=
						new EventHandler(
							this.OnCellDoubleClick);
				}
			}
		}

		private void InitializeComponent()
		{ 
			this.ResultGrid = new GridControl(); 
			this.dataRowTemplate = new Xceed.Grid.DataRow(); 
			this.dataRowStyle = new Xceed.Grid.VisualGridElementStyle(); 
			this.columnManagerRow = new ColumnManagerRow(); 
			this.decisionLink = new System.Windows.Forms.LinkLabel(); 
			this.actionsLink = new System.Windows.Forms.LinkLabel(); 
			this.filterLink = new System.Windows.Forms.LinkLabel(); 
			this.allRowsLabel = new System.Windows.Forms.Label(); 
			this.allRowsCountTextBox = new System.Windows.Forms.TextBox(); 
			this.unresolvedRowsLabel = new System.Windows.Forms.Label(); 
			this.unresolvedRowsCountTextBox = new System.Windows.Forms.TextBox(); 
			this.selectedRowsLabel = new System.Windows.Forms.Label(); 
			this.selectedRowsCountTextBox = new System.Windows.Forms.TextBox(); 
			((System.ComponentModel.ISupportInitialize)(this.ResultGrid)).BeginInit(); 
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).BeginInit(); 
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit(); 
			this.SuspendLayout(); 
			// 
			// gridCases 
			// 
			this.ResultGrid.AllowCellNavigation = false; 
			this.ResultGrid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right))); 
			this.ResultGrid.BackColor = System.Drawing.Color.White; 
			this.ResultGrid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D; 
			this.ResultGrid.DataRowTemplate = this.dataRowTemplate; 
			this.ResultGrid.DataRowTemplateStyles.Add(this.dataRowStyle); 
			this.ResultGrid.FixedHeaderRows.Add(this.columnManagerRow); 
			this.ResultGrid.GridLineColor = System.Drawing.SystemColors.ControlText; 
			this.ResultGrid.HideSelection = false; 
			this.ResultGrid.Location = new System.Drawing.Point(8, 8); 
			this.ResultGrid.Name = StringTable.GridName(); 
			this.ResultGrid.ReadOnly = false; 
			this.ResultGrid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended; 
			this.ResultGrid.ShowFocusRectangle = true; 
			this.ResultGrid.Size = new System.Drawing.Size(624, 208); 
			this.ResultGrid.TabIndex = 18; 
			this.ResultGrid.Title = StringTable.GridTitle(); 
			this.ResultGrid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter; 
			this.ResultGrid.SizeChanged += new System.EventHandler(this.OnGridSizeChanged); 
			this.ResultGrid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnGridKeyDown); 
			this.ResultGrid.SelectedRowsChanged += new System.EventHandler(this.OnSelectedRowsChanged); 
			// 
			// dataRow1 
			// 
			this.dataRowTemplate.AutoHeightMode = Xceed.Grid.AutoHeightMode.AllContent; 
			// 
			// columnManagerRow1 
			// 
			this.columnManagerRow.CanBeCurrent = true; 
			this.columnManagerRow.CanBeSelected = true; 
			// 
			// linkLabelSelectAll 
			// 
			this.decisionLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))); 
			this.decisionLink.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.decisionLink.Font = new System.Drawing.Font(StringTable.LinkFontName(), 9F); 
			this.decisionLink.Location = new System.Drawing.Point(440, 248); 
			this.decisionLink.Name = StringTable.DecisionLinkName(); 
			this.decisionLink.Size = new System.Drawing.Size(200, 16); 
			this.decisionLink.TabIndex = 19; 
			this.decisionLink.TabStop = true; 
			this.decisionLink.Text = StringTable.DecisionLinkText(); 
			this.decisionLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft; 
			this.decisionLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnDecisionLinkClicked); 
			// 
			// linkLabelObjects 
			// 
			this.actionsLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.actionsLink.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.actionsLink.Font = new System.Drawing.Font(StringTable.LinkFontName(), 9F); 
			this.actionsLink.Location = new System.Drawing.Point(136, 248); 
			this.actionsLink.Name = StringTable.ActionsLinkName(); 
			this.actionsLink.Size = new System.Drawing.Size(144, 16); 
			this.actionsLink.TabIndex = 23; 
			this.actionsLink.TabStop = true; 
			this.actionsLink.Text = StringTable.ActionsLinkText(); 
			this.actionsLink.TextAlign = System.Drawing.ContentAlignment.MiddleRight; 
			this.actionsLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnActionsLinkClicked); 
			// 
			// linkLabelFilter 
			// 
			this.filterLink.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.filterLink.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.filterLink.Font = new System.Drawing.Font(StringTable.LinkFontName(), 9F); 
			this.filterLink.Location = new System.Drawing.Point(8, 248); 
			this.filterLink.Name = StringTable.FilterLinkName(); 
			this.filterLink.Size = new System.Drawing.Size(120, 16); 
			this.filterLink.TabIndex = 24; 
			this.filterLink.TabStop = true; 
			this.filterLink.Text = StringTable.FilterLinkText(); 
			this.filterLink.TextAlign = System.Drawing.ContentAlignment.MiddleLeft; 
			this.filterLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.OnFilterLinkClicked); 
			// 
			// label1 
			// 
			this.allRowsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))); 
			this.allRowsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.allRowsLabel.Location = new System.Drawing.Point(304, 224); 
			this.allRowsLabel.Name = StringTable.AllRowsLabelName(); 
			this.allRowsLabel.Size = new System.Drawing.Size(104, 20); 
			this.allRowsLabel.TabIndex = 25; 
			this.allRowsLabel.Text = StringTable.AllRowsLabelText(); 
			this.allRowsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft; 
			// 
			// textBoxAllRowsCount 
			// 
			this.allRowsCountTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))); 
			this.allRowsCountTextBox.Location = new System.Drawing.Point(408, 224); 
			this.allRowsCountTextBox.Name = StringTable.AllRowsCountName(); 
			this.allRowsCountTextBox.ReadOnly = true; 
			this.allRowsCountTextBox.Size = new System.Drawing.Size(40, 20); 
			this.allRowsCountTextBox.TabIndex = 26; 
			this.allRowsCountTextBox.Text = StringTable.EmptyCountText(); 
			// 
			// label2 
			// 
			this.unresolvedRowsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))); 
			this.unresolvedRowsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.unresolvedRowsLabel.Location = new System.Drawing.Point(448, 224); 
			this.unresolvedRowsLabel.Name = StringTable.UnresolvedRowsLabelName(); 
			this.unresolvedRowsLabel.Size = new System.Drawing.Size(144, 20); 
			this.unresolvedRowsLabel.TabIndex = 27; 
			this.unresolvedRowsLabel.Text = StringTable.UnresolvedRowsLabelText(); 
			this.unresolvedRowsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter; 
			// 
			// textBoxGreenRowsCount 
			// 
			this.unresolvedRowsCountTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right))); 
			this.unresolvedRowsCountTextBox.Location = new System.Drawing.Point(592, 224); 
			this.unresolvedRowsCountTextBox.Name = StringTable.UnresolvedRowsCountName(); 
			this.unresolvedRowsCountTextBox.ReadOnly = true; 
			this.unresolvedRowsCountTextBox.Size = new System.Drawing.Size(40, 20); 
			this.unresolvedRowsCountTextBox.TabIndex = 28; 
			this.unresolvedRowsCountTextBox.Text = StringTable.EmptyCountText(); 
			// 
			// label4 
			// 
			this.selectedRowsLabel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.selectedRowsLabel.FlatStyle = System.Windows.Forms.FlatStyle.System; 
			this.selectedRowsLabel.Location = new System.Drawing.Point(8, 224); 
			this.selectedRowsLabel.Name = StringTable.SelectedRowsLabelName(); 
			this.selectedRowsLabel.Size = new System.Drawing.Size(112, 20); 
			this.selectedRowsLabel.TabIndex = 29; 
			this.selectedRowsLabel.Text = StringTable.SelectedRowsLabelText(); 
			this.selectedRowsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft; 
			// 
			// textBoxSelectedRowsCount 
			// 
			this.selectedRowsCountTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left))); 
			this.selectedRowsCountTextBox.Location = new System.Drawing.Point(120, 224); 
			this.selectedRowsCountTextBox.Name = StringTable.SelectedRowsCountName(); 
			this.selectedRowsCountTextBox.ReadOnly = true; 
			this.selectedRowsCountTextBox.Size = new System.Drawing.Size(40, 20); 
			this.selectedRowsCountTextBox.TabIndex = 30; 
			this.selectedRowsCountTextBox.Text = StringTable.EmptyCountText(); 
			// 
			// GridCases 
			// 
			this.AutoScroll = true; 
			this.AutoScrollMinSize = new System.Drawing.Size(496, 184); 
			this.Controls.Add(this.selectedRowsCountTextBox); 
			this.Controls.Add(this.selectedRowsLabel); 
			this.Controls.Add(this.unresolvedRowsCountTextBox); 
			this.Controls.Add(this.unresolvedRowsLabel); 
			this.Controls.Add(this.allRowsCountTextBox); 
			this.Controls.Add(this.allRowsLabel); 
			this.Controls.Add(this.filterLink); 
			this.Controls.Add(this.actionsLink); 
			this.Controls.Add(this.decisionLink); 
			this.Controls.Add(this.ResultGrid); 
			this.Name = "GridCases"; 
			this.Size = new System.Drawing.Size(640, 272); 
			((System.ComponentModel.ISupportInitialize)(this.ResultGrid)).EndInit(); 
			((System.ComponentModel.ISupportInitialize)(this.dataRowTemplate)).EndInit(); 
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit(); 
			this.ResumeLayout(false);

		}
		#region Обработка событий
		void OnCellDoubleClick(object sender, EventArgs e)
		{
			// ApplyColumnSettings runs here even when the dialog was cancelled or no row was
			// current.
			EditCurrentDecision();
			ApplyColumnSettings();
		}

		private void UpdateFonts()
		{
			int count = ResultGrid.DataRows.Count;
			for (int i = 0; i < count; i++)
			{
				// Assumes that grid row i corresponds to element i of items.
				global::App.Adapters2.StatefulRuleSet item = (global::App.Adapters2.StatefulRuleSet)items[i];
				Xceed.Grid.Cell cell = ((Xceed.Grid.CellRow)ResultGrid.DataRows[i]).
					Cells[StringTable.SecondColumnField()];
				// Italic marks rows whose state is neither RobotDecides nor ForceMerge, such as
				// Unresolved or NoMerge.
				FontStyle style = ((item.State != ItemKind.RobotDecides) &&
					(item.State != ItemKind.ForceMerge)) ?
					FontStyle.Italic : FontStyle.Regular;
				cell.Font = new System.Drawing.Font(
					StringTable.GridFontName(), 8.25F, style);
			}
		}

		void EditCurrentDecision()
		{ 
			// The index stays -1 when no data row is current, and then the method does nothing.
			int currentIndex = -1;
			int count = ResultGrid.DataRows.Count;
			for (int i = 0; i < count; i++)
			{
				if (ResultGrid.DataRows[i].Equals(
					ResultGrid.CurrentRow))
				{
					currentIndex = i;
					break;
				}
			}
			if (currentIndex >= 0)
			{
				global::App.Adapters2.StatefulRuleSet item = (global::App.Adapters2.StatefulRuleSet)items[currentIndex];

				global::App.Commit.CommittingRuleSet commitRules = new global::App.Commit.CommittingRuleSet(item);

				ReportDialog dialog = new ReportDialog(commitRules);
				 
				dialog.Settings = commitRules.State;
				
				if (dialog.ShowDialog(this) == DialogResult.OK)
				{
					// On OK, the wrapper's SetRightState runs first, then the item takes the state
					// chosen in the dialog. On cancel, the item is left untouched.
					commitRules.SetRightState();
					item.State = dialog.Settings;
					
					ApplyColumnSettings();
				}
			}
		}

		void UpdateColors()
		{
			int unresolvedCount = 0;
			int count = ResultGrid.DataRows.Count;
			for (int i = 0; i < count; i++)
			{
				global::App.Adapters2.StatefulRuleSet item = (global::App.Adapters2.StatefulRuleSet)items[i];
				Color color = DecidedColor;
				// Only Unresolved rows are counted and tested with AllMatch.
				if (item.State == ItemKind.Unresolved)
				{
					unresolvedCount++;
					color = global::App.Forms3.RuleSet.AllMatch(item.Key(), item.Left(), item.GetItems())
						? MatchedColor : UnmatchedColor;
				}

				((Xceed.Grid.VisualGridElement)((Xceed.Grid.CellRow)ResultGrid.DataRows[i]).Cells[StringTable.DecisionColumnField()]).ForeColor = color;
			}

			// The counters are rewritten on every ApplyColumnSettings, so they follow every edit.
			allRowsCountTextBox.Text = ResultGrid.DataRows.Count.ToString();
			unresolvedRowsCountTextBox.Text = unresolvedCount.ToString();
		}
		
		/// <summary>
		/// Edits the current row, not the selection; this link is enabled only when exactly one row
		/// is selected.
		/// </summary>
		void OnDecisionLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			EditCurrentDecision();
		}
		
		/// <summary>
		/// Skips a field that has no grid column, so the resize list may end up empty.
		/// </summary>
		void AddColumnIfExists(string fieldName, System.Collections.ArrayList columns)
		{
			Column column = ResultGrid.Columns[fieldName];
			if (column != null)
			{
				columns.Add(column);
			}
		}

		void OnGridSizeChanged(object sender, EventArgs e)
		{
			int newWidth = ResultGrid.Width;
			// Example: growing from 624 to 631 gives a delta of 7, and with both columns present
			// each gets 7 / 2 = 3, losing one pixel. A shrink of 7 gives -3 each, because C#
			// division truncates toward zero.
			int delta = newWidth - lastGridWidth;
			ArrayList columns = new ArrayList();

			AddColumnIfExists(StringTable.SecondColumnField(), columns);
			AddColumnIfExists(StringTable.FirstColumnField(), columns);

			int totalDelta = delta;
			int columnCount = columns.Count;
			if (columnCount > 0)
			{
				int share = totalDelta / columnCount;

				foreach (Column column in columns)
				{
					int width = column.Width + share;
					// A column that is hidden, or whose width would become negative, is left
					// unchanged, and its share is not passed to the other column.
					if ((width >= 0) && (column.Visible))
					{
						column.Width = width;
					}
				}
			}

			// The baseline moves even when some widths were not applied.
			lastGridWidth = newWidth;
		}


		
		/// <summary>
		/// Linear search using Equals; returns -1 when the row is not a data row.
		/// </summary>
		int IndexOfRow(DataRow row)
		{
			int count = ResultGrid.DataRows.Count;
			for (int i = 0; i < count; i++)
			{
				if (ResultGrid.DataRows[i].Equals(row))
				{
					return i;
				}
			}

			return -1;
		}
		
		private void OnActionsLinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// Show popup menu
			ContextMenu menu = new ContextMenu();
			Menu.MenuItemCollection menuItems = menu.MenuItems; 
			menuItems.Add(new MenuItem(StringTable.SetLeftMenuText(), new EventHandler(this.OnSetLeft))); 
			menuItems.Add(new MenuItem(StringTable.SetRightMenuText(), new EventHandler(this.OnSetRight))); 
			menuItems.Add(new MenuItem(StringTable.ResolveRightMenuText(), new EventHandler(this.OnResolveRight))); 
			menuItems.Add(new MenuItem(StringTable.ResolveLeftMenuText(), new EventHandler(this.OnResolveLeft)));

			// The menu opens at the link's right edge, in this control's coordinates.
			System.Drawing.Point location = actionsLink.Location;
			location.X += actionsLink.Size.Width;
			menu.Show(this, location);
		}

		private void ApplyToSelected(global::App.Adapters2.StatefulRuleSet.StateHandler handler)
		{
			foreach (DataRow row in ResultGrid.DataRows)
			{
				if (row.IsSelected)
				{
					int index = IndexOfRow(row);
					// Each selected row is mapped back to its list item by scanning the rows again
					// with IndexOfRow.
					global::App.Adapters2.StatefulRuleSet item = (global::App.Adapters2.StatefulRuleSet)items[index];
					handler(item);
				}
			}
			// Refreshes once after all handlers have run, not once per row.
			ApplyColumnSettings();
		}

		void OnSetLeft(object sender, EventArgs e)
		{
			ApplyToSelected(global::App.Adapters2.StatefulRuleSet.SetLeft);
		}
		
		void OnSetRight(object sender, EventArgs e)
		{
			ApplyToSelected(global::App.Adapters2.StatefulRuleSet.SetRight);
		}

		void OnResolveRight(object sender, EventArgs e)
		{
			ApplyToSelected(global::App.Adapters2.StatefulRuleSet.ResolveRight);
		}

		void OnResolveLeft(object sender, EventArgs e)
		{
			ApplyToSelected(global::App.Adapters2.StatefulRuleSet.ResolveLeft);
		}

		void SelectAll()
		{
			ResultGrid.SelectedRows.Clear();

			foreach (DataRow row in ResultGrid.DataRows)
			{
				ResultGrid.SelectedRows.Add(row);
			}
			ResultGrid.Refresh();
		}

		void OnFilterLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			// Show popup menu
			ContextMenu menu = new ContextMenu();

			Menu.MenuItemCollection menuItems = menu.MenuItems;

			menuItems.Add(new MenuItem(StringTable.SelectAllMenuText(), new EventHandler(this.OnSelectAll))); 
			menuItems.Add(new MenuItem(StringTable.SelectUnresolvedMenuText(), new EventHandler(this.OnSelectUnresolved))); 
			menuItems.Add(new MenuItem(StringTable.InvertSelectionMenuText(), new EventHandler(this.OnInvertSelection))); 

			System.Drawing.Point location = filterLink.Location;
			location.X += filterLink.Size.Width;

			menu.Show(this, location);
		}

		private void OnSelectAll(object sender, EventArgs e)
		{
			SelectAll();
		}
		
		private void OnSelectUnresolved(object sender, EventArgs e)
		{
			ResultGrid.SelectedRows.Clear();

			foreach (DataRow row in ResultGrid.DataRows)
			{
				// Reaches the item through row.Index here rather than IndexOfRow.
				if (((global::App.Adapters2.StatefulRuleSet)items[
					row.Index]).State == ItemKind.Unresolved)
				{
					ResultGrid.SelectedRows.Add(row);
				}
			}
			ResultGrid.Refresh();
		}

		void OnInvertSelection(object sender, EventArgs e)
		{
			foreach (DataRow row in ResultGrid.DataRows)
			{
				if (row.IsSelected)
				{
					ResultGrid.SelectedRows.Remove(row);
				}
				else
				{
					ResultGrid.SelectedRows.Add(row);
				}
			}
			ResultGrid.Refresh();
		}
		
		private void OnGridKeyDown(object sender, KeyEventArgs e)
		{
			// Ctrl+A selects every data row; other keys are ignored here.
			if (e.KeyCode == Keys.A)
			{
				if (e.Control)
				{
					SelectAll();
				}
			}
		}

		void OnSelectedRowsChanged(object sender, EventArgs e)
		{
			int selectedCount = ResultGrid.SelectedRows.Count;
			selectedRowsCountTextBox.Text = selectedCount.ToString();
			decisionLink.Enabled = (selectedCount == 1);
		}


		#endregion
	}
}
