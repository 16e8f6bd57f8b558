/*
 * User control that lists conflicts in an Xceed grid and lets the user resolve them one at a time
 * or in bulk. DataLoad binds the grid to the conflict list, hooks a double-click handler on every
 * cell and then styles the table. Grid rows are mapped back to the list by position, so data row i
 * stands for list item i. Each change of decision, whether from the single-conflict dialog or from
 * the bulk menus, ends in FixTableLookAndFeel, which retitles and hides columns, sets fonts and
 * status colors and refreshes the counters. preventRecursion carries the last known grid width
 * between resize events.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using Xceed.Grid;
using Xceed.Grid.Collections;
using Xceed.Grid.Editors;
using Xceed.Utils.Collections;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Элемент управления показывает пользователю конфликты.
	/// Получает на вход ArrayList конфликтов.
	/// </summary>
	public class ConflictsUC : System.Windows.Forms.UserControl
	{
		//Visual components
		public Xceed.Grid.GridControl grid;
		private Xceed.Grid.DataRow dataRow;
		private Xceed.Grid.VisualGridElementStyle normalDataRowElementStyle;
		private Xceed.Grid.ColumnManagerRow columnManagerRow;
		private System.Windows.Forms.LinkLabel linkMergeCurrent;
		private System.Windows.Forms.LinkLabel linkMergeSelected;
		/// <summary>
		/// The list bound to the grid; its indexes are taken to match the grid's data row indexes.
		/// </summary>
		private ArrayList currentConflictList;

		#region Visual components
		private System.Windows.Forms.Label lConflictCount;
		private System.Windows.Forms.TextBox txtConflictCount;
		private System.Windows.Forms.Label lUnresolvedConflictCount;
		private System.Windows.Forms.TextBox txtUnresolvedConflictsCount;
		private System.Windows.Forms.LinkLabel linkSelect;
		private System.Windows.Forms.Label lSelected;
		private System.Windows.Forms.TextBox txtSelectedCount;
		#endregion
		/// <summary>
		/// Last grid width seen; OnResize subtracts it from the new width to learn how far the name
		/// columns must grow or shrink.
		/// </summary>
		private int preventRecursion;
		private System.ComponentModel.Container components = null;

		const string COLUMNNAME_OLDOBJECT		= "OldObjectName";
		const string COLUMNNAME_MERGEDOBJECT	= "MergedObjectName";
		const string COLUMNNAME_DECISION		= "DecisionText";

		/// <summary>
		/// Status colors for the decision column: red for an unresolved conflict whose old and new
		/// objects differ, green for any resolved one, blue for an unresolved one whose objects are
		/// equal.
		/// </summary>
		protected static Color ColorConflict = Color.FromArgb(255, 0, 0);
		protected static Color ColorMerge = Color.FromArgb(00, 128, 00);
		protected static Color ColorEqual = Color.FromArgb(00, 00, 255);

		public ConflictsUC()
		{
			Xceed.Grid.Licenser.LicenseKey="YOUR-XCEED-GRID-LICENSE-KEY";
			this.InitializeComponent();
			//Текущий размер грида
			preventRecursion = grid.Size.Width;
			linkSelect.Text = String.Format("Выделить объекты {0}", '↓');
			linkMergeSelected.Text = String.Format("Действия с объектами {0}", '↓');
		}

		/// <summary>
		/// Replaces the arrow in the two menu links with a filled triangle; the constructor sets
		/// the arrow form.
		/// </summary>
		public void ChangeArrowsToTriangles()
		{
			linkSelect.Text = String.Format("Выделить объекты {0}", '▼');
			linkMergeSelected.Text = String.Format("Действия с объектами {0}", '▼');
		}
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// The data source is set first because AddEventHandlers walks the rows the binding creates
		/// and the styling looks columns up by field name.
		/// </summary>
		public void DataLoad(ArrayList aconflicts)		
		{
			currentConflictList = aconflicts;
			grid.DataSource = aconflicts;
			this.AddEventHandlers();
			this.FixColumnsLookAndFeel();
		}

		private void FixColumnsLookAndFeel()
		{
			FixTableLookAndFeel();
			this.FixColumnsHeadersSize();
		}

		/// <summary>
		/// Runs after every decision change: columns other than decision, old and new object names
		/// are hidden, and the visible ones are ordered decision, old, new.
		/// </summary>
		public void FixTableLookAndFeel()
		{
			ColumnList columns = grid.Columns;
			foreach(Column column in grid.Columns)
			{
				switch(column.FieldName)
				{
					case COLUMNNAME_OLDOBJECT:
					{
						column.Title = "Объект";
						column.VisibleIndex = 1;
						break;
					}
					case COLUMNNAME_MERGEDOBJECT:
					{
						column.Title = "Новый объект";
						column.VisibleIndex = 2;
						break;
					}
					case COLUMNNAME_DECISION:
					{
						column.Title = "Состояние";
						column.VisibleIndex = 0;
						break;
					}
					default:
					{
						column.Visible = false;
						break;
					}
				}
			}
			this.ColorMergedCell();
			grid.Refresh();
			// Also fills the total and unresolved counters.
			this.ColorConflictColumn();
		}
		/// <summary>
		/// Gives the decision column a fixed 150 pixels and splits what is left evenly between the
		/// other columns, hidden ones included. With a grid 624 wide and a 20-pixel row selector,
		/// 624 - 20 - 23 - 150 = 431, so each other column gets 215; the width is stored so later
		/// resizes start from it.
		/// </summary>
		private void FixColumnsHeadersSize()
		{
			const int textHeaderWidthEnough	=	150;
			//фиксированная ширина ячейки значка решения
			preventRecursion = grid.Width;
			//освободившееся от значка решения и фиксированных ссылок пространство
			int calcWidth = preventRecursion - grid.RowSelectorPane.Width - 23 - textHeaderWidthEnough;
			//от освободившегося пространства забираем половину
			int halfWidth = calcWidth / 2;
			foreach(Column column in grid.Columns)
				column.Width = (column.FieldName == COLUMNNAME_DECISION? textHeaderWidthEnough : halfWidth);
		}

		#region Visual event lookup

		/// <summary>
		/// Hooks a double-click on each cell of each current data row, so double-clicking anywhere
		/// in a row opens that row's conflict.
		/// </summary>
		private void AddEventHandlers()
		{
			foreach(DataRow row in grid.DataRows)
			{
				foreach(Cell cell in row.Cells)
				{
					cell.DoubleClick+=new EventHandler(OnResolveConflict);
				}		
			}
		}

		#endregion

		#region Designer block
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.grid = new Xceed.Grid.GridControl();
			this.dataRow = new Xceed.Grid.DataRow();
			this.normalDataRowElementStyle = new Xceed.Grid.VisualGridElementStyle();
			this.columnManagerRow = new Xceed.Grid.ColumnManagerRow();
			this.linkMergeCurrent = new System.Windows.Forms.LinkLabel();
			this.linkMergeSelected = new System.Windows.Forms.LinkLabel();
			this.linkSelect = new System.Windows.Forms.LinkLabel();
			this.lConflictCount = new System.Windows.Forms.Label();
			this.txtConflictCount = new System.Windows.Forms.TextBox();
			this.lUnresolvedConflictCount = new System.Windows.Forms.Label();
			this.txtUnresolvedConflictsCount = new System.Windows.Forms.TextBox();
			this.lSelected = new System.Windows.Forms.Label();
			this.txtSelectedCount = new System.Windows.Forms.TextBox();
			((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).BeginInit();
			this.SuspendLayout();
			// 
			// grid
			// 
			this.grid.AllowCellNavigation = false;
			this.grid.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.grid.BackColor = System.Drawing.Color.White;
			this.grid.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.grid.DataRowTemplate = this.dataRow;
			this.grid.DataRowTemplateStyles.Add(this.normalDataRowElementStyle);
			this.grid.FixedHeaderRows.Add(this.columnManagerRow);
			this.grid.GridLineColor = System.Drawing.SystemColors.ControlText;
			this.grid.HideSelection = false;
			this.grid.Location = new System.Drawing.Point(8, 8);
			this.grid.Name = "grid";
			this.grid.ReadOnly = false;
			this.grid.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			this.grid.ShowFocusRectangle = true;
			this.grid.Size = new System.Drawing.Size(624, 208);
			this.grid.TabIndex = 18;
			this.grid.Title = "Конфликты";
			this.grid.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
			this.grid.SizeChanged += new System.EventHandler(this.OnResize);
			this.grid.KeyDown += new System.Windows.Forms.KeyEventHandler(this.grid_KeyDown);
			this.grid.SelectedRowsChanged += new System.EventHandler(this.grid_SelectedRowsChanged);
			// 
			// dataRow
			// 
			this.dataRow.AutoHeightMode = Xceed.Grid.AutoHeightMode.None;
			// 
			// columnManagerRow
			// 
			this.columnManagerRow.CanBeCurrent = true;
			this.columnManagerRow.CanBeSelected = true;
			// 
			// linkMergeCurrent
			// 
			this.linkMergeCurrent.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.linkMergeCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkMergeCurrent.Font = new System.Drawing.Font("Times New Roman", 9F);
			this.linkMergeCurrent.Location = new System.Drawing.Point(440, 248);
			this.linkMergeCurrent.Name = "linkMergeCurrent";
			this.linkMergeCurrent.Size = new System.Drawing.Size(200, 16);
			this.linkMergeCurrent.TabIndex = 19;
			this.linkMergeCurrent.TabStop = true;
			this.linkMergeCurrent.Text = "Редактировать текущий конфликт…";
			this.linkMergeCurrent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.linkMergeCurrent.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.MergeCurrentObject);
			// 
			// linkMergeSelected
			// 
			this.linkMergeSelected.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.linkMergeSelected.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkMergeSelected.Font = new System.Drawing.Font("Times New Roman", 9F);
			this.linkMergeSelected.Location = new System.Drawing.Point(136, 248);
			this.linkMergeSelected.Name = "linkMergeSelected";
			this.linkMergeSelected.Size = new System.Drawing.Size(144, 16);
			this.linkMergeSelected.TabIndex = 23;
			this.linkMergeSelected.TabStop = true;
			this.linkMergeSelected.Text = "Действия с объектами »";
			this.linkMergeSelected.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.linkMergeSelected.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkMergeSelected_LinkClicked);
			// 
			// linkSelect
			// 
			this.linkSelect.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.linkSelect.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.linkSelect.Font = new System.Drawing.Font("Times New Roman", 9F);
			this.linkSelect.Location = new System.Drawing.Point(8, 248);
			this.linkSelect.Name = "linkSelect";
			this.linkSelect.Size = new System.Drawing.Size(120, 16);
			this.linkSelect.TabIndex = 24;
			this.linkSelect.TabStop = true;
			this.linkSelect.Text = "Выделить объекты »";
			this.linkSelect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.linkSelect.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkSelect_LinkClicked);
			// 
			// lConflictCount
			// 
			this.lConflictCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lConflictCount.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lConflictCount.Location = new System.Drawing.Point(304, 224);
			this.lConflictCount.Name = "lConflictCount";
			this.lConflictCount.Size = new System.Drawing.Size(104, 20);
			this.lConflictCount.TabIndex = 25;
			this.lConflictCount.Text = "Всего конфликтов";
			this.lConflictCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtConflictCount
			// 
			this.txtConflictCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.txtConflictCount.Location = new System.Drawing.Point(408, 224);
			this.txtConflictCount.Name = "txtConflictCount";
			this.txtConflictCount.ReadOnly = true;
			this.txtConflictCount.Size = new System.Drawing.Size(40, 20);
			this.txtConflictCount.TabIndex = 26;
			this.txtConflictCount.Text = "10000";
			// 
			// lUnresolvedConflictCount
			// 
			this.lUnresolvedConflictCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.lUnresolvedConflictCount.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lUnresolvedConflictCount.Location = new System.Drawing.Point(448, 224);
			this.lUnresolvedConflictCount.Name = "lUnresolvedConflictCount";
			this.lUnresolvedConflictCount.Size = new System.Drawing.Size(144, 20);
			this.lUnresolvedConflictCount.TabIndex = 27;
			this.lUnresolvedConflictCount.Text = "из них не неразрешённых";
			this.lUnresolvedConflictCount.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// txtUnresolvedConflictsCount
			// 
			this.txtUnresolvedConflictsCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.txtUnresolvedConflictsCount.Location = new System.Drawing.Point(592, 224);
			this.txtUnresolvedConflictsCount.Name = "txtUnresolvedConflictsCount";
			this.txtUnresolvedConflictsCount.ReadOnly = true;
			this.txtUnresolvedConflictsCount.Size = new System.Drawing.Size(40, 20);
			this.txtUnresolvedConflictsCount.TabIndex = 28;
			this.txtUnresolvedConflictsCount.Text = "10000";
			// 
			// lSelected
			// 
			this.lSelected.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lSelected.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.lSelected.Location = new System.Drawing.Point(8, 224);
			this.lSelected.Name = "lSelected";
			this.lSelected.Size = new System.Drawing.Size(112, 20);
			this.lSelected.TabIndex = 29;
			this.lSelected.Text = "Выделено объектов";
			this.lSelected.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// txtSelectedCount
			// 
			this.txtSelectedCount.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.txtSelectedCount.Location = new System.Drawing.Point(120, 224);
			this.txtSelectedCount.Name = "txtSelectedCount";
			this.txtSelectedCount.ReadOnly = true;
			this.txtSelectedCount.Size = new System.Drawing.Size(40, 20);
			this.txtSelectedCount.TabIndex = 30;
			this.txtSelectedCount.Text = "10000";
			// 
			// ConflictsUC
			// 
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(496, 184);
			this.Controls.Add(this.txtSelectedCount);
			this.Controls.Add(this.lSelected);
			this.Controls.Add(this.txtUnresolvedConflictsCount);
			this.Controls.Add(this.lUnresolvedConflictCount);
			this.Controls.Add(this.txtConflictCount);
			this.Controls.Add(this.lConflictCount);
			this.Controls.Add(this.linkSelect);
			this.Controls.Add(this.linkMergeSelected);
			this.Controls.Add(this.linkMergeCurrent);
			this.Controls.Add(this.grid);
			this.Name = "ConflictsUC";
			this.Size = new System.Drawing.Size(640, 272);
			((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnManagerRow)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion
		#region Event Handlers

		/// <summary>
		/// Called on a cell double-click; restyles the table even when the dialog was cancelled.
		/// </summary>
		private void OnResolveConflict(object sender, System.EventArgs e)
		{
			MergeCurrent();
			FixTableLookAndFeel();
		}

		/// <summary>
		/// Shows the merged object name in italics for rows whose decision is neither Conflicted
		/// nor Add, and in regular type for those two.
		/// </summary>
		private void ColorMergedCell()
		{
			for(int rowind=0; rowind<grid.DataRows.Count; rowind++)
			{
				Conflict conf = (Conflict)currentConflictList[rowind];
				FontStyle style = (conf.Decision != ConflictDecision.Conflicted) && (conf.Decision != ConflictDecision.Add)? FontStyle.Italic : FontStyle.Regular;
				Cell col = (Cell)grid.DataRows[rowind].Cells[COLUMNNAME_MERGEDOBJECT];
				col.Font = new Font("Microsoft Sans Serif", 8.25f, style);
			}
		}

		/// <summary>
		/// Edits the current row's conflict through a ConflictBuffer, so the dialog works on the
		/// buffer; only on OK is the buffer saved and the form's decision written back, and on
		/// Cancel the conflict keeps its data and decision. Does nothing when no data row is
		/// current.
		/// </summary>
		private void MergeCurrent()
		{
			DataRow currentDataRow = grid.CurrentRow as DataRow;
			int selectedRowIndex = currentDataRow == null ? -1 : grid.DataRows.IndexOf(currentDataRow);
			if(selectedRowIndex < 0) return;

			Conflict conflict = (Conflict)currentConflictList[selectedRowIndex];
			ConflictBuffer buffer = new ConflictBuffer(conflict);
			ConflictForm form = new ConflictForm(buffer);			
			form.Decision = buffer.Decision;

			if(form.ShowDialog(this) == DialogResult.OK)
			{
				buffer.SaveData();
				conflict.Decision = form.Decision;
				FixTableLookAndFeel();
			}
		}

		/// <summary>
		/// Colors each decision cell and counts rows still Conflicted: an unresolved row is blue
		/// when ObjectValues.AreEqual finds old and new equal over the conflict's fields, otherwise
		/// red, and a resolved row is green.
		/// </summary>
		private void ColorConflictColumn()
		{
			int unresolvedConflicts = 0;			
			for(int i=0;i<grid.DataRows.Count; i++)
			{				
				Conflict conflict = (Conflict)currentConflictList[i];
				Color color = conflict.Decision != ConflictDecision.Conflicted? ColorMerge:
				ObjectValues.AreEqual(conflict.Old, conflict.New, conflict.Fields)? ColorEqual : ColorConflict;
				if(conflict.Decision == ConflictDecision.Conflicted) unresolvedConflicts++;
				grid.DataRows[i].Cells[COLUMNNAME_DECISION].ForeColor = color;
			}
			this.txtConflictCount.Text = grid.DataRows.Count.ToString();
			this.txtUnresolvedConflictsCount.Text = unresolvedConflicts.ToString();
		}

		#region Context menus for merge
		private void MergeCurrentObject(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			MergeCurrent();
		}

		/// <summary>
		/// Adds the named column only if the grid has it, so OnResize copes with absent columns.
		/// </summary>
		private void AddThisCaptionsInArray(string name, ArrayList arrayList)
		{
			Column column = grid.Columns[name];
			if(column!=null) arrayList.Add(column);
		}
		/// <summary>
		/// Current grid sizing handler.
		/// Resizes columns headers with grid size.
		/// </summary>
		private void OnResize(object sender, System.EventArgs e)
		{			
			//вычисляем разницу размеров грида
			int currentSize = grid.Width;
			// Spreads the width change evenly over the merged and old name columns: growing from
			// 624 to 724 adds 50 pixels to each. Integer division drops a remainder, so a 5-pixel
			// change gives 2 each, and a column that is hidden or would go below zero keeps its
			// width; the stored width is updated in every case.
			int delta = currentSize - preventRecursion;			
			//отбираем необходимые для ресайза колонки с заголовками
			ArrayList columns = new ArrayList();
			AddThisCaptionsInArray(COLUMNNAME_MERGEDOBJECT, columns);
			AddThisCaptionsInArray(COLUMNNAME_OLDOBJECT, columns);
			//если колонки найдены
			if(columns.Count > 0)
			{
				//то равномерно изменяем их размер в соответствии с изменением размера грида
				int deltaPerOne = delta / columns.Count;
				foreach(Column column in columns)
				{
					int newWidth = column.Width + deltaPerOne;
					if((newWidth >= 0) && column.Visible) column.Width = newWidth;
				}
			}
			//запоминаем текущий размер грида
			preventRecursion = currentSize;
		}
		/// <summary>
		/// Linear search that returns the position of the row among the grid's data rows, or -1
		/// when it is absent.
		/// </summary>
		private int GetDataRowIndex(DataRow row)
		{
			for(int i=0; i<grid.DataRows.Count; i++)
				if ((grid.DataRows[i]).Equals(row))
					return i;
			return -1;
		}

		#region Context menus
		/// <summary>
		/// Builds a menu of four bulk actions and shows it just right of the link; each item
		/// applies one Conflict resolver to the selected rows.
		/// </summary>
		private void linkMergeSelected_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			ContextMenu m=new ContextMenu();
			Menu.MenuItemCollection c=m.MenuItems;
			c.Add(new MenuItem("&Добавить импортирумые объекты",	new EventHandler(MergeSelectedAdd)));
			c.Add(new MenuItem("&Игнорировать импортируемые объекты (ничего не менять)", new EventHandler(MergeSelectedIgnore)));
			c.Add(new MenuItem("&Обновить объекты в базе (оставлять конфликтующие значения неизменёнными - из базы)", new EventHandler(MergeSelectedOld)));
			c.Add(new MenuItem("&Обновить объекты в базе (брать конфликтующие значения из импортированных данных)", new EventHandler(MergeSelectedNew)));
			Point p = linkMergeSelected.Location;
			p.X+=linkMergeSelected.Size.Width;
			m.Show(this, p);
		}

		/// <summary>
		/// Applies the given resolver to the conflict of every selected data row, then restyles the
		/// table once at the end; with nothing selected only the restyle runs.
		/// </summary>
		private void MergeSelected(Conflict.Resolve method)
		{
			foreach(DataRow row in grid.DataRows)
			{
				if(row.IsSelected)
				{
					int index=this.GetDataRowIndex(row);
					Conflict conflict=(Conflict)currentConflictList[index];
					method(conflict);
				}
			}
			FixTableLookAndFeel();
		}

		private void MergeSelectedAdd(object sender, System.EventArgs e)
		{
			MergeSelected(new Conflict.Resolve(Conflict.sAddNew));
		}

		private void MergeSelectedIgnore(object sender, System.EventArgs e)
		{
			MergeSelected(new Conflict.Resolve(Conflict.sIgnore));
		}

		private void MergeSelectedOld(object sender, System.EventArgs e)
		{
			MergeSelected(new Conflict.Resolve(Conflict.sMergeBasedOnOld));
		}

		private void MergeSelectedNew(object sender, System.EventArgs e)
		{
			MergeSelected(new Conflict.Resolve(Conflict.sMergeBasedOnNew));
		}

		/// <summary>
		/// Clears the selection first, which also drops a selected header row, then adds every data
		/// row.
		/// </summary>
		private void SelectAll()
		{
			grid.SelectedRows.Clear();
			foreach(DataRow dr in grid.DataRows)
			{
				grid.SelectedRows.Add(dr);
			}
			grid.Refresh();
		}

		private void linkSelect_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			ContextMenu cm = new ContextMenu();
			Menu.MenuItemCollection mic=cm.MenuItems;
			mic.Add(new MenuItem("&Всё!", new System.EventHandler(SelectAllOnMenuMerge)));
			mic.Add(new MenuItem("&Неразрешённое", new System.EventHandler(SelectUnresolvedMenuMerge)));
			mic.Add(new MenuItem("&Невыбранное", new System.EventHandler(SelectReversedMenuMerge)));
			Point p = linkSelect.Location;
			p.X+=linkSelect.Size.Width;
			cm.Show(this, p);
		}

		private void SelectAllOnMenuMerge(object sender, System.EventArgs e)
		{
			SelectAll();
		}

		/// <summary>
		/// Selects exactly the rows whose conflict is still Conflicted, finding each conflict by
		/// the row's Index.
		/// </summary>
		private void SelectUnresolvedMenuMerge(object sender, System.EventArgs e)
		{
			grid.SelectedRows.Clear();
			foreach(DataRow row in grid.DataRows)
			{
				Conflict conflict = (Conflict)currentConflictList[row.Index];
				if(conflict.Decision == ConflictDecision.Conflicted)
					grid.SelectedRows.Add(row);
			}
			grid.Refresh();
		}

		/// <summary>
		/// Inverts the selection of each data row.
		/// </summary>
		private void SelectReversedMenuMerge(object sender, System.EventArgs e)
		{
			foreach(DataRow row in grid.DataRows)
			{
				if(row.IsSelected)
				{
					grid.SelectedRows.Remove(row);
				}
				else
				{
					grid.SelectedRows.Add(row);
				}
			}
			grid.Refresh();
		}
		#endregion
		#endregion

		/// <summary>
		/// Ctrl+A in the grid selects all data rows.
		/// </summary>
		private void grid_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.KeyCode==Keys.A && e.Control) 
				this.SelectAll();
		}

		/// <summary>
		/// Shows the selection count and enables the single-conflict link only when exactly one row
		/// is selected.
		/// </summary>
		private void grid_SelectedRowsChanged(object sender, System.EventArgs e)
		{
			int selected = this.grid.SelectedRows.Count;
			this.txtSelectedCount.Text = selected.ToString();
			this.linkMergeCurrent.Enabled = (selected == 1);

		}
		#endregion
	}
}
