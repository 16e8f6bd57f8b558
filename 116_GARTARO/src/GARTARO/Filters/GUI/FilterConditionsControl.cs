/*
 * Edits the list of conditions of one named filter in a grid and saves the filter under the name
 * the user types. A FilterListControl, passed in through theFilterListControl, drives it: its edit
 * event runs DataLoad with the filter, the action and the user-filter store; its load event hides
 * the control; and its finalize event offers to save pending changes. Grid row i is kept in step
 * with FieldFilters[i]. Adding, editing, deleting and clearing update both together, and
 * m_ModifyFilterIndex decides between appending and replacing. Saving checks the name, writes
 * through the store according to the action, then raises CloseEvent.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using OBVEVO.Common;
using Xceed.Grid;
using Xceed.Grid.Collections;

using GARTARO.Filters.Core;

namespace GARTARO.Filters.GUI
{
	public class FilterConditionsControl : System.Windows.Forms.UserControl
	{	
		private GridControl gridFilterValues;
		private Column gridColumn;
		private Column column1;
		private DataRow dataRow;
		private ColumnManagerRow gridColumnManagerRow1;
		private ColumnManagerCell gridColumnManagerCell2;
		private ColumnManagerCell gridColumnManagerCell3;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.Button buttonNewFilterCondition;
		private System.Windows.Forms.Button buttonChangeFilterCondition;
		private System.Windows.Forms.Button buttonDeleteFilterCondition;
		/// <summary>
		/// Filter being edited, set by DataLoad. Conditions are added to and removed from the list
		/// its FieldFilters property returns.
		/// </summary>
		private NamedCustomDBFilter theFilter = null;
		private System.Windows.Forms.TextBox textBoxFilterName;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button buttonSaveFilter;
		/// <summary>
		/// Dirty flag behind IsChanged. Each add, edit, delete or clear of a condition sets it, a
		/// successful save or a cancel resets it, and OnFinalizeView reads it.
		/// </summary>
		private bool IsModified = false;
		private System.Windows.Forms.Button buttonClearAll;
		private System.Windows.Forms.Button buttonCancel;
		private Column column;
		private ColumnManagerCell columnManagerCell;
		private DataCell cell1;
		FilterListControl theListControl;
		/// <summary>
		/// Object set through Home and passed unchanged to every FilterConditionDialog this control
		/// opens.
		/// </summary>
		Object home;

		FilterAction theFilterAction;

		private DataCell cell2;
		private DataCell cell;
		
		public FilterConditionsControl()
		{
			Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX";

			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Handler for the list control's finalize event. It asks about saving only when the dirty
		/// flag is set and at least one condition remains, and calls Save on yes. If every
		/// condition was removed, no prompt appears even though the flag is set.
		/// </summary>
		protected void OnFinalizeView(System.Object sender, EventArgs ea)
		{
			if (IsChanged && m_FilterValues.Count != 0)
			{
				if (Alert.YesNo(this, "Сохранить изменения в фильтре " + theFilter.Name))
					Save();
			}
		}

		/// <summary>
		/// Shortcut to the loaded filter's FieldFilters. It is null before the first DataLoad, and
		/// assignments are ignored while no filter is loaded.
		/// </summary>
		private ArrayList m_FilterValues
		{
			get
			{
				if (theFilter != null)
					return theFilter.FieldFilters;
				else
					return null;
			}
			set
			{
				if (theFilter != null)
					theFilter.FieldFilters = value;
			}
		}

		/// <summary>
		/// The index is reset to -1 first so that AddRow appends one row per condition instead of
		/// overwriting row m_ModifyFilterIndex. The store state taken from ea is needed later by
		/// Save, CheckName and the UserFilter and UserFilterType properties. With no conditions,
		/// the edit buttons are disabled.
		/// </summary>
		public void DataLoad(System.Object sender, FilterListEditEventArgs ea)
		{
			this.m_ModifyFilterIndex = -1;
			theFilter = ea.Filter;
			this.FilterAction = ea.Action;
			theUserFilterState = ea.UserFilterState;

			gridFilterValues.BeginInit();
			gridFilterValues.DataRows.Clear();
			foreach (CustomFilterItem Item in m_FilterValues)
				AddRow(Item);
			gridFilterValues.EndInit();

			OnChange(null, null);

			if (m_FilterValues.Count == 0)
				AddNewCondition();

			textBoxFilterName.Text = theFilter.Name;
			this.Visible = true;

			this.Focus();
		}

		/// <summary>
		/// Appends a row when m_ModifyFilterIndex is -1; otherwise it rewrites the row at that
		/// index, which must be the condition's position in FieldFilters. Cells follow the row
		/// template order: 0 holds Title, 1 the text PrepareDescription appends to sb, and 2
		/// IsFilledText.
		/// </summary>
		private void AddRow(CustomFilterItem Item)
		{
			gridFilterValues.BeginInit();
			DataRow grRow = null;
			if (m_ModifyFilterIndex == -1)
				grRow = gridFilterValues.DataRows.AddNew();
			else
			{
				grRow = (gridFilterValues.DataRows as ReadOnlyDataRowList)[m_ModifyFilterIndex] as DataRow;
				grRow.BeginEdit();
			}

			((CellRow)grRow).Cells[0].Value=Item.Title;
			StringBuilder sb = new StringBuilder();
			Item.PrepareDescription(sb);
			((CellRow)grRow).Cells[1].Value=sb.ToString();
			((CellRow)grRow).Cells[2].Value=Item.IsFilledText;
			grRow.EndEdit();
			gridFilterValues.EndInit();
		}

		/// <summary>
		/// Subscribes to the list control's edit, load and finalize events. Each assignment
		/// subscribes again, so setting it twice runs every handler twice per event.
		/// </summary>
		internal FilterListControl theFilterListControl
		{
			set 
			{
				value.FilterListEditEvent+=new FilterListControl.FilterListEditEventHandler(DataLoad);
				value.LoadFiltersEvent+=new EventHandler(this.OnLoadFilters);
				value.FinalizeViewEvent+=new EventHandler(this.OnFinalizeView);
				theListControl=value;
			}
		}

		/// <summary>
		/// Makes the next condition an append and disables every button except the add button; it
		/// is used whenever the condition list becomes empty.
		/// </summary>
		private void AddNewCondition()
		{
			m_ModifyFilterIndex = -1;
			SetBtns(false);
		}

		private void EditCondition()
		{
			SetBtns(true);
		}

		/// <summary>
		/// Switches clear-all, change, delete and save together; the add button is left enabled in
		/// every case.
		/// </summary>
		private void SetBtns(bool Value)
		{
			buttonClearAll.Enabled=Value;
			buttonChangeFilterCondition.Enabled=Value;
			buttonDeleteFilterCondition.Enabled=Value;
			buttonSaveFilter.Enabled=Value;
		}

		/// <summary>
		/// -1 means the next confirmed condition is appended; any other value is both the grid row
		/// and the FieldFilters index to replace. Example: double-clicking the third row sets 2, so
		/// the dialog's result replaces FieldFilters[2] and rewrites row 2.
		/// </summary>
		private int modifyFilterIndex = -1;

		internal int m_ModifyFilterIndex
		{
			get
			{
				return modifyFilterIndex;
			}
			set
			{
				modifyFilterIndex = value;
			}
		}

		public void OnChange()
		{
			m_ModifyFilterIndex = (gridFilterValues.CurrentRow as DataRow).Index;
		}

		internal Object Home
		{
			set
			{
				home = value;
			}
		}

		/// <summary>
		/// Double-clicking the grid is wired to AddFilterCondition, while double-clicking the row
		/// template or any of its cells runs EditFilterCondition. The data cells bind in order to
		/// Column1 (field title), Column2 (description) and column1 (filled flag); the last is
		/// displayed first through VisibleIndex 0.
		/// </summary>
		private void InitializeComponent()
		{
			this.gridFilterValues = new Xceed.Grid.GridControl();
			this.gridColumn = new Xceed.Grid.Column();
			this.column1 = new Xceed.Grid.Column();
			this.column = new Xceed.Grid.Column();
			this.dataRow = new Xceed.Grid.DataRow();
			this.cell = new Xceed.Grid.DataCell();
			this.cell2 = new Xceed.Grid.DataCell();
			this.cell1 = new Xceed.Grid.DataCell();
			this.gridColumnManagerRow1 = new Xceed.Grid.ColumnManagerRow();
			this.columnManagerCell = new Xceed.Grid.ColumnManagerCell();
			this.gridColumnManagerCell2 = new Xceed.Grid.ColumnManagerCell();
			this.gridColumnManagerCell3 = new Xceed.Grid.ColumnManagerCell();
			this.buttonNewFilterCondition = new System.Windows.Forms.Button();
			this.buttonChangeFilterCondition = new System.Windows.Forms.Button();
			this.buttonDeleteFilterCondition = new System.Windows.Forms.Button();
			this.textBoxFilterName = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonSaveFilter = new System.Windows.Forms.Button();
			this.buttonClearAll = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.gridFilterValues)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.gridColumnManagerRow1)).BeginInit();
			this.SuspendLayout();
			// 
			// gridFilterValues
			// 
			this.gridFilterValues.AllowCellNavigation = false;
			this.gridFilterValues.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.gridFilterValues.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.gridFilterValues.Columns.Add(this.gridColumn);
			this.gridFilterValues.Columns.Add(this.column1);
			this.gridFilterValues.Columns.Add(this.column);
			this.gridFilterValues.DataRowTemplate = this.dataRow;
			this.gridFilterValues.FixedHeaderRows.Add(this.gridColumnManagerRow1);
			this.gridFilterValues.GridLineBackColor = System.Drawing.SystemColors.Control;
			this.gridFilterValues.GridLineColor = System.Drawing.SystemColors.ControlDark;
			this.gridFilterValues.Location = new System.Drawing.Point(10, 69);
			this.gridFilterValues.Name = "gridFilterValues";
			this.gridFilterValues.ReadOnly = true;
			this.gridFilterValues.RowSelectorPane.Visible = false;
			this.gridFilterValues.ScrollBars = Xceed.Grid.GridScrollBars.Vertical;
			this.gridFilterValues.SelectionMode = System.Windows.Forms.SelectionMode.One;
			this.gridFilterValues.Size = new System.Drawing.Size(480, 287);
			this.gridFilterValues.SortedColumns.AddRange(new Xceed.Grid.Column[] {});
			this.gridFilterValues.TabIndex = 5;
			this.gridFilterValues.Title = "";
			this.gridFilterValues.TreeLineColor = System.Drawing.SystemColors.ControlDark;
			this.gridFilterValues.UIStyle = Xceed.UI.UIStyle.Standard;
			this.gridFilterValues.DoubleClick += new System.EventHandler(this.AddFilterCondition);
			// 
			// gridColumn
			// 
			this.gridColumn.SortDirection = Xceed.Grid.SortDirection.None;
			this.gridColumn.Title = "Поле";
			this.gridColumn.VisibleIndex = 1;
			this.gridColumn.Width = 257;
			this.gridColumn.Initialize("Column1", typeof(System.String));
			// 
			// column1
			// 
			this.column1.SortDirection = Xceed.Grid.SortDirection.None;
			this.column1.Title = "Значение";
			this.column1.VisibleIndex = 2;
			this.column1.Width = 458;
			this.column1.Initialize("Column2", typeof(System.String));
			// 
			// column
			// 
			this.column.SortDirection = Xceed.Grid.SortDirection.None;
			this.column.Title = "Заполнен";
			this.column.VisibleIndex = 0;
			this.column.Width = 66;
			this.column.Initialize("column1", typeof(System.String));
			// 
			// dataRow
			// 
			this.dataRow.AutoHeightMode = Xceed.Grid.AutoHeightMode.Wrap;
			this.dataRow.Cells.Add(this.cell);
			this.dataRow.Cells.Add(this.cell2);
			this.dataRow.Cells.Add(this.cell1);
			this.dataRow.DoubleClick += new System.EventHandler(this.EditFilterCondition);
			// 
			// cell
			// 
			this.cell.BackColor = System.Drawing.SystemColors.Window;
			this.cell.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.cell.ForeColor = System.Drawing.SystemColors.WindowText;
			this.cell.ReadOnly = true;
			this.cell.DoubleClick += new System.EventHandler(this.EditFilterCondition);
			this.cell.Initialize("Column1");
			// 
			// cell2
			// 
			this.cell2.BackColor = System.Drawing.SystemColors.Window;
			this.cell2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.cell2.ForeColor = System.Drawing.SystemColors.WindowText;
			this.cell2.ReadOnly = true;
			this.cell2.DoubleClick += new System.EventHandler(this.EditFilterCondition);
			this.cell2.Initialize("Column2");
			// 
			// cell1
			// 
			this.cell1.DoubleClick += new System.EventHandler(this.EditFilterCondition);
			this.cell1.Initialize("column1");
			// 
			// gridColumnManagerRow1
			// 
			this.gridColumnManagerRow1.Cells.Add(this.columnManagerCell);
			this.columnManagerCell.Initialize("column1");
			// 
			// buttonNewFilterCondition
			// 
			this.buttonNewFilterCondition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
			this.buttonNewFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonNewFilterCondition.Location = new System.Drawing.Point(10, 39);
			this.buttonNewFilterCondition.Name = "buttonNewFilterCondition";
			this.buttonNewFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonNewFilterCondition.TabIndex = 1;
			this.buttonNewFilterCondition.Text = "Добавить условие";
			this.buttonNewFilterCondition.Click += new System.EventHandler(this.AddFilterCondition);
			// 
			// buttonChangeFilterCondition
			// 
			this.buttonChangeFilterCondition.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonChangeFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonChangeFilterCondition.Location = new System.Drawing.Point(126, 39);
			this.buttonChangeFilterCondition.Name = "buttonChangeFilterCondition";
			this.buttonChangeFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonChangeFilterCondition.TabIndex = 2;
			this.buttonChangeFilterCondition.Text = "Изменить условие";
			this.buttonChangeFilterCondition.Click += new System.EventHandler(this.EditFilterCondition);
			// 
			// buttonDeleteFilterCondition
			// 
			this.buttonDeleteFilterCondition.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonDeleteFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonDeleteFilterCondition.Location = new System.Drawing.Point(242, 39);
			this.buttonDeleteFilterCondition.Name = "buttonDeleteFilterCondition";
			this.buttonDeleteFilterCondition.Size = new System.Drawing.Size(113, 23);
			this.buttonDeleteFilterCondition.TabIndex = 3;
			this.buttonDeleteFilterCondition.Text = "Удалить условие";
			this.buttonDeleteFilterCondition.Click += new System.EventHandler(this.DeleteFilterCondition);
			// 
			// textBoxFilterName
			// 
			this.textBoxFilterName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.textBoxFilterName.Location = new System.Drawing.Point(136, 10);
			this.textBoxFilterName.MaxLength = 100;
			this.textBoxFilterName.Name = "textBoxFilterName";
			this.textBoxFilterName.Size = new System.Drawing.Size(352, 21);
			this.textBoxFilterName.TabIndex = 0;
			this.textBoxFilterName.Text = "";
			// 
			// label1
			// 
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.label1.Location = new System.Drawing.Point(10, 10);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(121, 23);
			this.label1.TabIndex = 18;
			this.label1.Text = "Название фильтра";
			// 
			// buttonSaveFilter
			// 
			this.buttonSaveFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.buttonSaveFilter.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonSaveFilter.Location = new System.Drawing.Point(80, 363);
			this.buttonSaveFilter.Name = "buttonSaveFilter";
			this.buttonSaveFilter.Size = new System.Drawing.Size(200, 23);
			this.buttonSaveFilter.TabIndex = 6;
			this.buttonSaveFilter.Text = "Сохранить фильтр";
			this.buttonSaveFilter.Click += new System.EventHandler(this.ClickButton);
			// 
			// buttonClearAll
			// 
			this.buttonClearAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonClearAll.Location = new System.Drawing.Point(378, 39);
			this.buttonClearAll.Name = "buttonClearAll";
			this.buttonClearAll.Size = new System.Drawing.Size(113, 23);
			this.buttonClearAll.TabIndex = 4;
			this.buttonClearAll.Text = "Удалить все";
			this.buttonClearAll.Click += new System.EventHandler(this.ClearAllFilterCondition);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Location = new System.Drawing.Point(291, 363);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(200, 23);
			this.buttonCancel.TabIndex = 7;
			this.buttonCancel.Text = "Отменить";
			this.buttonCancel.Click += new System.EventHandler(this.Cancel);
			// 
			// FilterConditionsControl
			// 
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonClearAll);
			this.Controls.Add(this.buttonSaveFilter);
			this.Controls.Add(this.textBoxFilterName);
			this.Controls.Add(this.buttonDeleteFilterCondition);
			this.Controls.Add(this.buttonChangeFilterCondition);
			this.Controls.Add(this.buttonNewFilterCondition);
			this.Controls.Add(this.gridFilterValues);
			this.Controls.Add(this.label1);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterConditionsControl";
			this.Size = new System.Drawing.Size(500, 400);
			((System.ComponentModel.ISupportInitialize)(this.gridFilterValues)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataRow)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.gridColumnManagerRow1)).EndInit();
			this.ResumeLayout(false);

		}

		#region delegate - событие закрытия контрола - ClickButton
		//============================================ ПОЛЕ ===================================================
		/// <summary>
		/// Делегат для события закрытия контрола: ClickButton
		/// </summary>
		public delegate void CloseEventHandler(System.Object sender, CloseFilterConditionEventArgs ea);
		public event CloseEventHandler CloseEvent;

		#endregion

		#region delegate - событие изменения фильтра - ChangeFilterItem
		//============================================ ПОЛЕ ===================================================
		/// <summary>
		/// Делегат для события изменения фильтра: ChangeFilterItem
		/// </summary>
		public delegate void ChangeConditionEventHandler(System.Object sender, ChangeConditionEventArgs ea);

		#endregion

		#region delegate - событие загрузки фильтра в GC из фильатра пользовательского интерфейса - LoadFilter
		//============================================ ПОЛЕ ===================================================
		/// <summary>
		/// Делегат для события загрузки фильтра в GC из фильатра пользовательского интерфейса: LoadFilter
		/// </summary>
		public delegate void EditFilterConditionLoadEventHandler(System.Object sender, EditFilterConditionLoadEventArgs ea);

		#endregion

		#region Закрытие контрола - ClickButton - Закрытие контрола с сохранением фильтра
		/// <summary>
		/// If any name check or the store write fails, the control stays open. Only after a
		/// successful save does it clear the edit index and dirty flag and raise CloseEvent with
		/// the typed name.
		/// </summary>
		private void ClickButton(System.Object sender, System.EventArgs ea)
		{
			// Сохранение фильтра
			if (!Save()) return;

			m_ModifyFilterIndex = -1;
			IsChanged = false;

			CloseEvent(this, new CloseFilterConditionEventArgs(textBoxFilterName.Text));
		}
		#endregion

		/// <summary>
		/// A name is accepted when UserFilter.CheckFilterName returns true and the list control's
		/// CheckName returns false, or when the name is unchanged during ChangeFilter. Because
		/// &amp;&amp; binds tighter than ||, the second case skips the uniqueness checks: editing
		/// filter "A" and keeping "A" passes.
		/// </summary>
		private bool CheckName()
		{
			if (UserFilter.CheckFilterName(UserFilterType, textBoxFilterName.Text)
				&& !theListControl.CheckName(textBoxFilterName.Text) || theFilter.Name == textBoxFilterName.Text
				&& this.FilterAction == FilterAction.ChangeFilter) 
				return true;
			Alert.Warning(this, "Фильтр с таким именем уже существует." + Environment.NewLine + "Введите другое имя.");
			return false;
		}

		/// <summary>
		/// Rejects any name containing '*', the prefix the description panel puts before system
		/// filter names.
		/// </summary>
		private bool CheckZent()
		{
			if (textBoxFilterName.Text.IndexOf("*") == -1)
				return true;
			Alert.Warning(this, "Имя фильтра не может содержать символ '*'." + Environment.NewLine + "Введите другое имя.");
			return false;
		}

		/// <summary>
		/// Rejects empty or whitespace-only names; the text is saved untrimmed.
		/// </summary>
		private bool CheckFilterName()
		{
			// Проверка имени фильтра
			if (textBoxFilterName.Text.Trim() != String.Empty)
				return true;
			Alert.Warning(this, "Имя фильтра не может быть пустым." + Environment.NewLine + "Введите другое имя.");
			return false;
		}

		//========================================================================================
		//       Закрытие контрола без сохранения фильтра - Cancel
		//========================================================================================
		private void Cancel(Object sender, System.EventArgs ea)
		{
			// Closes through EditCancel without saving; EditCancel re-enables the buttons and
			// raises CloseEvent.
			m_ModifyFilterIndex = -1;
			IsChanged = false;
			EditCancel();
		}

		internal bool IsChanged
		{
			get
			{
				return IsModified;
			}
			set
			{
				IsModified = value;
			}
		}

		internal String LastFilter
		{
			get 
			{
				return textBoxFilterName.Text;
			}
		}

		internal FilterAction FilterAction
		{
			get 
			{
				return theFilterAction;
			}
			set 
			{
				theFilterAction = value;
			}
		}

		/// <summary>
		/// Runs the checks in order (blank, '*', duplicate) and stops at the first failure. It then
		/// writes by action: ChangeFilter passes the name held before the rename together with the
		/// renamed filter, NewFilter adds, and CloneFilter uses the two-argument ChangeFilter. Any
		/// other action returns false. Name is set on the filter before the store call, even if
		/// that call then fails.
		/// </summary>
		private bool Save()
		{
			if (! this.CheckFilterName())
				return false;
			if (! this.CheckZent())
				return false;
			if (! this.CheckName())
				return false;

			switch (this.FilterAction)
			{
				case FilterAction.ChangeFilter:
				{
					String OldName = theFilter.Name;
					theFilter.Name =  textBoxFilterName.Text;
					return UserFilter.ChangeFilter(UserFilterType, OldName, theFilter);
				}
					
				case FilterAction.NewFilter:
				{
					theFilter.Name =  textBoxFilterName.Text;
					return UserFilter.AddFilter(UserFilterType, theFilter);
				}
				case FilterAction.CloneFilter:
				{
					theFilter.Name =  textBoxFilterName.Text;
					return UserFilter.ChangeFilter(UserFilterType, theFilter);
				}
			}
			return false;
		}

		#region Добавление условия фильра - AddFilterCondition

		/// <summary>
		/// Opens the dialog for a new condition only while theFilter.CustomItemCount is below 3; at
		/// 3 or more it shows a warning instead.
		/// </summary>
		private void AddFilterCondition(System.Object sender, System.EventArgs ea)
		{
			if (theFilter.CustomItemCount < 3)
			{
				m_ModifyFilterIndex = -1;
				EditCondition(m_ModifyFilterIndex);
			}
			else
				Alert.Warning(this, "Число незаполненных условий фильтра может быть не больше 3");
		}
		#endregion


		#region Добавление/редактирование условия фильтра - FilterCondition - Добавление значенмя фильтра
		/// <summary>
		/// Appends to FieldFilters and enables the buttons when the index is -1; otherwise it
		/// replaces the entry at that index. AddRow then makes the same choice in the grid, so the
		/// list and the rows stay aligned.
		/// </summary>
		private void FilterCondition(CustomFilterItem  a_Value)
		{
			// Добавление значенмя фильтра
			if (m_ModifyFilterIndex == -1)
			{
				m_FilterValues.Add(a_Value);
				SetBtns(true);
			}
			else
			{
				m_FilterValues[m_ModifyFilterIndex] = a_Value;
			}

			// Показываем результат:
			AddRow(a_Value);

			OnChange(null, null);

			IsChanged = true;
		}
		#endregion

		/// <summary>
		/// Does nothing without a current row; otherwise it records that row's index so the
		/// dialog's result replaces it.
		/// </summary>
		private void EditFilterCondition(System.Object sender, System.EventArgs ea)
		{
			// Изменение условия для уже существующей записи фильтра
			if (gridFilterValues.CurrentRow == null) return;
			m_ModifyFilterIndex = (gridFilterValues.CurrentRow as DataRow).Index;
			EditCondition(m_ModifyFilterIndex);
		}

		/// <summary>
		/// The dialog gets the filter, the index (-1 for a new condition) and whether
		/// CustomItemCount is still below 3. Only an OK result changes anything.
		/// </summary>
		private void EditCondition(Int32 a_ModifyFilterIndex)
		{
			FilterConditionDialog fcd = new FilterConditionDialog(theFilter, a_ModifyFilterIndex, home, (theFilter.CustomItemCount < 3));

			if (fcd.ShowDialog(this) == DialogResult.OK)
				FilterCondition(fcd.CurrentFilterItem);
		}

		#region Удаление условия фильтра - DeleteFilterCondition - Удаление выделенного 
		/// <summary>
		/// The index is read from the row while it is still in the grid, so the matching
		/// FieldFilters entry is removed before the row itself. If the list is empty afterwards,
		/// the buttons are disabled.
		/// </summary>
		private void DeleteFilterCondition(System.Object sender, System.EventArgs ea)
		{
			// Удаление выделенного 
			DataRow dr = gridFilterValues.CurrentRow as DataRow;

			if(dr != null)
			{   
				m_FilterValues.RemoveAt(dr.Index);

				dr.Remove();
				
				// Показываем результат:
				OnChange(null, null);

				IsChanged = true;
			}

			// Делаем недоступными кнопки, если нет условий фильтра
			if(m_FilterValues.Count == 0) AddNewCondition();
		}
		#endregion

		#region Обработка события изменения Grid - OnChange - изменение ширины колонок Field и Value

		/// <summary>
		/// Gives the filled column 16% of the display width, the field column 42% and the value
		/// column the rest. For 480: 0.16*480=76.8 rounds to 77, 0.42*480=201.6 rounds to 202, and
		/// the value column gets 480-202-77=201.
		/// </summary>
		private void OnChange(System.Object sender, System.EventArgs ea)
		{
			this.column.Width=System.Convert.ToInt32(this.gridFilterValues.DisplayRectangle.Width*0.16);
			this.gridColumn.Width=System.Convert.ToInt32(this.gridFilterValues.DisplayRectangle.Width*0.42);
			this.column1.Width=this.gridFilterValues.DisplayRectangle.Width-this.gridColumn.Width-this.column.Width;

			foreach (Column Column in this.gridFilterValues.Columns)
			{
				Column.ReadOnly=true;
			}
		}

		#endregion

		/// <summary>
		/// Returns early on an empty grid; otherwise it clears conditions and rows together,
		/// disables the buttons and marks the filter changed.
		/// </summary>
		private void ClearAllFilterCondition(System.Object sender, System.EventArgs ea)
		{
			if (gridFilterValues.DataRows.Count == 0) return;

			// Удаление значений фильтров из коллекции
			m_FilterValues.Clear();

			gridFilterValues.DataRows.Clear();

			// Показываем результат:
			OnChange(null, null);

			AddNewCondition();
			IsChanged = true;
		}

		/// <summary>
		/// Re-enables the buttons through EditCondition() and raises CloseEvent with the current
		/// name text; nothing is saved.
		/// </summary>
		private void EditCancel()
		{
			EditCondition();
			// Закрытие контрола
			CloseEvent(this, new CloseFilterConditionEventArgs(textBoxFilterName.Text));
			return;
		}

		/// <summary>
		/// Hidden whenever the list control loads its filters; the next DataLoad makes it visible
		/// again.
		/// </summary>
		public void OnLoadFilters(System.Object sender, EventArgs ea)
		{
			this.Visible = false;
		}

		/// <summary>
		/// Both this and UserFilterType read the state supplied to the last DataLoad, so neither
		/// works before DataLoad has run.
		/// </summary>
		private UserFilter UserFilter
		{
			get
			{
				return theUserFilterState.UserFilterInstance;
			}
		}

		private string UserFilterType
		{
			get
			{
				return theUserFilterState.UserFilterType;
			}
		}

		private IUserFilterState theUserFilterState;
	}

	#region EditFilterConditionLoadEventArgs - производный класс - событие загрузки данных в контрол
	//================================================= КЛАСС ================================================================
	/// <summary>
	/// EditFilterConditionLoadEventArgs - производный класс - событие загрузки данных в контрол
	/// </summary>
	public class EditFilterConditionLoadEventArgs : EventArgs
	{
		public EditFilterConditionLoadEventArgs(NamedCustomDBFilter filter, Int32 index)
		{
			ModifiedIndex = index;
			Filter = filter;
		}

		public Int32 ModifiedIndex;

		public NamedCustomDBFilter Filter;
	}
	#endregion

	#region ChangeConditionEventArgs - производный класс - событие изменения фильтра - IndexAndNameChange
	//================================================= КЛАСС ================================================================
	/// <summary>
	/// ChangeConditionEventArgs - производный класс - событие изменения фильтра - IndexAndNameChange
	/// </summary>
	public class ChangeConditionEventArgs : EventArgs
	{
		public ChangeConditionEventArgs(Int32 index)
		{
			ModifiedIndex = index;
		}

		public Int32 ModifiedIndex;
	}
	#endregion

	#region CloseFilterConditionEventArgs - производный класс - закрытие контрола - FilterName
	//================================================= КЛАСС ================================================================
	/// <summary>
	/// CloseFilterConditionEventArgs - производный класс - закрытие контрола - FilterName
	/// </summary>
	public class CloseFilterConditionEventArgs : EventArgs
	{
		public CloseFilterConditionEventArgs(String name)
		{
			FilterName = name;
		}

		public String FilterName;
	}
	#endregion

}
