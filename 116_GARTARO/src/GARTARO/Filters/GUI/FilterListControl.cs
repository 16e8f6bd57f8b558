/*
 * Shows built-in filters, marked with a leading '*' and kept read-only, together with the user's
 * own filters of one type. It turns button, key and mouse actions into events for the surrounding
 * dialog. The owning dialog wires it in through the two write-only properties, and its load event
 * then calls DataLoad, which stores the built-in filters and the state and fills the list. Add,
 * Change and Clone build a filter, raise FilterListEditEvent and disable the control until the
 * conditions pane closes; that close reloads the list with the edited name selected. FilterList
 * keeps load order while the list box is sorted, so rows are mapped back to it by name.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using OBVEVO.Common;
using GARTARO.Filters.Core;

namespace GARTARO.Filters.GUI
{
	public class FilterListControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.Button AddFilterButton;
		private System.Windows.Forms.Button ChangeFilterButton;
		private System.Windows.Forms.Button CloneFilterButton;
		private System.Windows.Forms.Button DeleteFilterButton;
		private System.Windows.Forms.ListBox listBoxFilters;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Built-in filters first, then user filters, in load order; because the list box rows are
		/// sorted, rows are matched to entries by name through FindFilterIndex.
		/// </summary>
		private NamedCustomDBFilter[] FilterList;
		private IUserFilterState userFilterState;
		private UserFilter UserFilter
		{
			get
			{
				return userFilterState.UserFilterInstance;
			}
		}
		private string UserFilterType
		{
			get
			{
				return userFilterState.UserFilterType;
			}
		}
		private FilterItemsSpecs FilterSpecifications
		{
			get
			{
				return userFilterState.FilterSpecifications;
			}
		}
		public delegate void FilterListEditEventHandler(object sender, FilterListEditEventArgs ea);
		public event FilterListEditEventHandler FilterListEditEvent;
		public delegate void FilterListSelectEventHandler(object sender, FilterListSelectEventArgs ea);
		public event FilterListSelectEventHandler FilterListSelectEvent;
		public event EventHandler LoadFiltersEvent;
		public event EventHandler FinalizeViewEvent;
		internal int CurrentItem
		{
			get
			{
				return currentItem;
			}
			set
			{
				currentItem = value;
			}
		}
		/// <summary>
		/// Reads the row at CurrentItem, so CurrentItem must be a valid list box index.
		/// </summary>
		internal bool IsStandartFilter 
		{
			get 
			{
				return IsStandart(listBoxFilters.Items[CurrentItem].ToString());
			}
		}
		/// <summary>
		/// Holds the built-in NamedCustomDBFilter objects, not strings; IsStandart compares against
		/// their Name.
		/// </summary>
		ArrayList standartFilterNames = new ArrayList();
		internal bool IsStandart(string itm)
		{
			if (itm != String.Empty)
			{
				// A leading '*' marks a built-in row; Replace then strips every '*' in the text
				// before comparing.
				if (itm[0] == '*')
					itm = itm.Replace("*", "");
				
				foreach (object filterName in standartFilterNames)
					if (((NamedCustomDBFilter)filterName).Name == itm)
						return true;
			}
			return false;
		}

		private int currentItem = -1;

		/// <summary>
		/// Only subscribes to CloseEvent; no reference to the pane is kept.
		/// </summary>
		internal FilterConditionsControl theFilterConditionsControl
		{
			set
			{
				value.CloseEvent += new FilterConditionsControl.CloseEventHandler(OnFilterConditionsControlClose);
			}
		}

		internal EditFiltersDialog theEditFilterDialog
		{
			set
			{
				value.LoadDialogEvent += new EditFiltersDialog.EditFiltersDialogLoadEventHandler(DataLoad);
				value.FinalizeViewEvent += new EventHandler(OnFinalizeView);
			}
		}

		public NamedCustomDBFilter CurrentFilter
		{
			get
			{
				if (FilterList == null || FilterList.Length == 0)
					return null;
				// The selected row's text, with any '*' prefix, is mapped back to a FilterList
				// position.
				int itm = FindFilterIndex(listBoxFilters.Items[listBoxFilters.SelectedIndex].ToString());
				return FilterList[itm];
			}
		}

		static string NEW_FILTER = "Новый фильтр";
		
		/// <summary>
		/// AddFilterButton_Click refuses a new filter when the user's count for the current type
		/// equals this value.
		/// </summary>
		public static int MaxUserFilterCount = 20;


		public FilterListControl()
		{
			InitializeComponent();
		}
		
		protected void OnFinalizeView(object sender, EventArgs ea)
		{
			FinalizeViewEvent(this, new EventArgs());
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

		private void InitializeComponent()
		{
			this.listBoxFilters = new System.Windows.Forms.ListBox();
			this.AddFilterButton = new System.Windows.Forms.Button();
			this.ChangeFilterButton = new System.Windows.Forms.Button();
			this.DeleteFilterButton = new System.Windows.Forms.Button();
			this.CloneFilterButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// listBoxFilters
			// 
			this.listBoxFilters.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.listBoxFilters.HorizontalScrollbar = true;
			this.listBoxFilters.Location = new System.Drawing.Point(10, 10);
			this.listBoxFilters.Name = "listBoxFilters";
			this.listBoxFilters.Size = new System.Drawing.Size(175, 264);
			this.listBoxFilters.TabIndex = 0;
			this.listBoxFilters.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listBoxFilters_KeyDown);
			this.listBoxFilters.DoubleClick += new System.EventHandler(this.listBoxFilters_DoubleClick);
			this.listBoxFilters.SelectedIndexChanged += new System.EventHandler(this.listBoxFilters_SelectedIndexChanged);
			// 
			// AddFilterButton
			// 
			this.AddFilterButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.AddFilterButton.Location = new System.Drawing.Point(10, 280);
			this.AddFilterButton.Name = "AddFilterButton";
			this.AddFilterButton.Size = new System.Drawing.Size(175, 23);
			this.AddFilterButton.TabIndex = 1;
			this.AddFilterButton.Text = "Добавить";
			this.AddFilterButton.Click += new System.EventHandler(this.AddFilterButton_Click);
			// 
			// ChangeFilterButton
			// 
			this.ChangeFilterButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.ChangeFilterButton.Location = new System.Drawing.Point(10, 335);
			this.ChangeFilterButton.Name = "ChangeFilterButton";
			this.ChangeFilterButton.Size = new System.Drawing.Size(175, 24);
			this.ChangeFilterButton.TabIndex = 3;
			this.ChangeFilterButton.Text = "Изменить";
			this.ChangeFilterButton.Click += new System.EventHandler(this.ChangeFilterButton_Click);
			// 
			// DeleteFilterButton
			// 
			this.DeleteFilterButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.DeleteFilterButton.Location = new System.Drawing.Point(10, 363);
			this.DeleteFilterButton.Name = "DeleteFilterButton";
			this.DeleteFilterButton.Size = new System.Drawing.Size(175, 23);
			this.DeleteFilterButton.TabIndex = 4;
			this.DeleteFilterButton.Text = "Удалить";
			this.DeleteFilterButton.Click += new System.EventHandler(this.DeleteFilterButton_Click);
			// 
			// CloneFilterButton
			// 
			this.CloneFilterButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.CloneFilterButton.Location = new System.Drawing.Point(10, 307);
			this.CloneFilterButton.Name = "CloneFilterButton";
			this.CloneFilterButton.Size = new System.Drawing.Size(175, 23);
			this.CloneFilterButton.TabIndex = 2;
			this.CloneFilterButton.Text = "Клонировать";
			this.CloneFilterButton.Click += new System.EventHandler(this.CloneFilterButton_Click);
			// 
			// FilterListControl
			// 
			this.Controls.Add(this.CloneFilterButton);
			this.Controls.Add(this.DeleteFilterButton);
			this.Controls.Add(this.ChangeFilterButton);
			this.Controls.Add(this.AddFilterButton);
			this.Controls.Add(this.listBoxFilters);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Name = "FilterListControl";
			this.Size = new System.Drawing.Size(190, 400);
			this.ResumeLayout(false);

		}
		
		public void DataLoad(object sender, EditFiltersDialogLoadEventArgs ea)
		{
			if (ea.Filters != null)
			{
				// Rebuilt from scratch on each load; CurrentItem 0 points at the first row so
				// IsStandartFilter has a row to read.
				standartFilterNames = new ArrayList();
				foreach (NamedCustomDBFilter filter in ea.Filters)
				{
					standartFilterNames.Add(filter);
				}
				CurrentItem = 0;
			}
			userFilterState = ea.UserFilterState;
			LoadItemsToList(String.Empty);
		}

		/// <summary>
		/// Called when the conditions pane closes and when Add is refused, so LoadFiltersEvent
		/// listeners see the reload after every edit attempt.
		/// </summary>
		internal void OnFilterListEditEvent(string selectedName)
		{
			LoadItemsToList(selectedName);
			LoadFiltersEvent(this, new EventArgs());
		}

		#region FilterList processing

		/// <summary>
		/// True when the list already holds a filter of that name (built-in or the user's).
		/// </summary>
		internal bool CheckName(string name)
		{
			return FilterNames != null && Array.IndexOf(FilterNames, name) >= 0;
		}
		
		private string[] FilterNames
		{
			get
			{
				// Stays null until a list has been loaded, which CheckName and
				// GenerateNewFilterName both test for; the names carry no '*' prefix.
				string[] names = null;

				if (FilterList != null)
				{
					names = new string[FilterList.Length];
					for (int i = 0; i < FilterList.Length; i++)
						names[i] = FilterList[i].Name;
				}
				return names;
			}
		}

		private void LoadItemsToList(string selectedName)
		{
			listBoxFilters.Items.Clear();

			ArrayList filterList = UserFilter.GetNamedCustomDBFilters(UserFilterType);
			
			// This branch is reached when there are neither built-in nor user filters to show.
			if ((filterList == null || filterList.Count == 0) && (standartFilterNames == null || standartFilterNames.Count == 0))
			{
				// With nothing to select, the editing buttons are turned off and listeners are
				// told there is no filter.
				ChangeFilterButton.Enabled = false;
				DeleteFilterButton.Enabled = false;
				FilterListSelectEvent(this, new FilterListSelectEventArgs(null, false));
				return;
			}
			// For example, 2 built-in and 3 user filters give 5 slots.
			int filterCount = 
				(filterList == null ? 0 : filterList.Count) + 
				(standartFilterNames == null ? 0 : standartFilterNames.Count);
			
			FilterList = new NamedCustomDBFilter[filterCount];

			int i = 0;
			if (standartFilterNames != null)
			{
				i = 0;
				// i keeps its value past the built-in entries, so the user filters below fill the
				// slots after them.
				for ( ; i < standartFilterNames.Count; i++)
				{
					FilterList[i] = (NamedCustomDBFilter)standartFilterNames[i];
					listBoxFilters.Items.Add("*" + FilterList[i].Name);
				}
			}
			
			if (filterList != null)
				foreach (NamedCustomDBFilter filter in filterList)
				{
					FilterList[i++] = filter;
					listBoxFilters.Items.Add(filter.Name);
				}

			// Sorting reorders the rows, which is why positions are resolved by name afterwards
			// rather than by row index.
			listBoxFilters.Sorted = true;
			int index = listBoxFilters.Items.IndexOf(selectedName);
			// An unknown name falls back to the first row.
			listBoxFilters.SelectedIndex = (index == -1) ? 0 : index;
			// An empty or unknown selectedName gives -1 here, and then the filter on the first row
			// is reported instead.
			int itemIndex = FindFilterIndex(selectedName);
			if (index == -1 && itemIndex == -1)
				itemIndex = FindFilterIndex(listBoxFilters.Items[0].ToString());
			// Listeners get a copy of the chosen filter, together with whether its row is
			// built-in.
			FilterListSelectEvent(this, new FilterListSelectEventArgs(new NamedCustomDBFilter(FilterList[itemIndex]), this.IsStandartFilter));
		}

		/// <summary>
		/// Counts up from 1 and rescans all names after every clash, built-in names included: with
		/// NEW_FILTER + " 1" and NEW_FILTER + " 2" taken, the first scan bumps to 2, the rescan
		/// bumps to 3, and NEW_FILTER + " 3" is returned.
		/// </summary>
		internal string GenerateNewFilterName()
		{
			string[] FilterNameList = FilterNames;

			int counter = 1;
			string newName = NEW_FILTER + " " + counter.ToString();

			if (FilterNameList != null)
			{
				bool repeated;
				do
				{
					repeated = false;
					for (int i = 0; i < FilterNameList.Length; i++)
						if (newName.CompareTo(FilterNameList[i]) == 0)
						{
							counter++;
							newName = NEW_FILTER + " " + counter.ToString();
							repeated = true;
							break;
						}
				} while(repeated);
			}
			return newName;
		}

		private void ChangeFilterButton_Click (object sender, System.EventArgs e)
		{
			NamedCustomDBFilter endFilter = null;
			endFilter = new NamedCustomDBFilter(CurrentFilter);
			// The control stays disabled until OnFilterConditionsControlClose re-enables it.
			this.Enabled = false;
			FilterListEditEvent(this, new FilterListEditEventArgs(endFilter, FilterAction.ChangeFilter, userFilterState));
		}

		private void listBoxFilters_DoubleClick (object sender, System.EventArgs e)
		{
			// Built-in filters cannot be changed, so a double click clones them instead.
			if (IsStandartFilter)
				CloneFilterButton_Click(sender, e);
			else
				ChangeFilterButton_Click(sender, e);
		}

		private void AddFilterButton_Click (object sender, System.EventArgs e)
		{
			// Only user filters of the current type count toward the limit; at the limit a warning
			// is shown and the list is reloaded instead of opening an edit.
			if (UserFilter.FilterCount(UserFilterType) == MaxUserFilterCount)
			{
				Alert.Warning(this, "Пользовательских фильтров может быть не больше " + MaxUserFilterCount.ToString() + "." + System.Environment.NewLine + "Удалите несколько из них.");
				OnFilterListEditEvent(String.Empty);
				return;
			}
			NamedCustomDBFilter endFilter = new NamedCustomDBFilter(FilterSpecifications, GenerateNewFilterName());
			this.Enabled = false;
			FilterListEditEvent(this, new FilterListEditEventArgs(endFilter, FilterAction.NewFilter, userFilterState));
		}

		private void DeleteFilterButton_Click (object sender, System.EventArgs e)
		{
			DeleteCurrentFilter();
		}

		private void listBoxFilters_SelectedIndexChanged (object sender, System.EventArgs e)
		{
			CurrentItem = listBoxFilters.SelectedIndex;
			// Built-in filters are read-only, so Delete and Change are off while one is selected.
			if (IsStandartFilter)
			{
				DeleteFilterButton.Enabled = false;
				ChangeFilterButton.Enabled = false;
			}
			else
			{
				DeleteFilterButton.Enabled = true;
				ChangeFilterButton.Enabled = true;
			}
			FilterListSelectEvent(this, new FilterListSelectEventArgs(CurrentFilter, IsStandartFilter));
		}
				
		/// <summary>
		/// Returns the FilterList position whose Name equals name once any '*' is removed; empty or
		/// unknown names give -1.
		/// </summary>
		private int FindFilterIndex(string name)
		{
			int index = 0;
			if (name != String.Empty)
			{
				if (name[0] == '*')
					name = name.Replace("*", "");
				foreach (NamedCustomDBFilter FilterName in FilterList)
				{
					if (FilterName.Name == name)
						return index;
					index++;
				}
			}
			return -1;
		}
		
		private void listBoxFilters_KeyDown (object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// The Delete key is ignored on built-in rows.
			if( e.KeyCode == System.Windows.Forms.Keys.Delete && !IsStandartFilter )
			{
				DeleteCurrentFilter();
			}
		}		
		
		private void DeleteCurrentFilter()
		{
			if (Alert.YesNo(this, "Вы действительно хотите удалить " + CurrentFilter.Name))
			{
				// Removal goes through UserFilter by type and name; the list is then rebuilt with
				// no requested selection, so it lands on row 0.
				UserFilter.RemoveFilter(UserFilterType, CurrentFilter.Name);
				CurrentItem = 0;
				LoadItemsToList(String.Empty);
			}
		}
				
		#endregion
		
		#region Событие, возбуждаемое нажатием Ok или Cancel в дочерней форме
		public void OnFilterConditionsControlClose(object sender, CloseFilterConditionEventArgs ea)
		{	
			this.Enabled = true;	
			// Reloads the list and reselects the name reported by the conditions pane.
			OnFilterListEditEvent(ea.FilterName);
		}
		#endregion

		private void CloneFilterButton_Click(object sender, EventArgs e)
		{
			NamedCustomDBFilter endFilter = null;
			endFilter = new NamedCustomDBFilter(FilterSpecifications, GenerateNewFilterName());
			
			// ArrayList.Clone is shallow, so the clone gets its own list but shares the field
			// filter objects with the source filter.
			endFilter.FieldFilters = (ArrayList)CurrentFilter.FieldFilters.Clone();
			this.Enabled = false;
			FilterListEditEvent(this, new FilterListEditEventArgs(endFilter, FilterAction.CloneFilter, userFilterState));
		}
	}
	public class FilterListSelectEventArgs: EventArgs
	{
		/// <summary>
		/// Filter is null when there is nothing to show; IsStandart tells listeners the filter is a
		/// built-in one.
		/// </summary>
		public NamedCustomDBFilter Filter = null;
		public bool IsStandart = false;
		public FilterListSelectEventArgs(NamedCustomDBFilter filter, bool isstandart)
		{
			Filter = filter;
			IsStandart = isstandart;
		}
	}

	public class FilterListEditEventArgs : EventArgs
	{
		public NamedCustomDBFilter Filter;
		public FilterAction Action;
		public IUserFilterState UserFilterState;

		public FilterListEditEventArgs(NamedCustomDBFilter filter, FilterAction action, IUserFilterState state)
		{
			Filter = filter;
			Action = action;
			UserFilterState = state;
		}
	}
}
