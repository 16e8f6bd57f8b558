/*
 * Shows a list of named entries drawn from two sources, local entries handed in by the hosting
 * dialog and entries read from a settings store, inside a dialog that hosts the list. EntryDialog
 * creates the list control, details panel and editor, wires their events in LoadDialog and then
 * raises dataLoading, so EntryListControl.LoadEntries receives the source and fills the list. The
 * add, copy and open actions disable the list and raise operationRequested with a FilterLevel. The
 * dialog then hides its OK and Cancel buttons until the editor submits; at that point the list is
 * re-enabled and refilled with the submitted text selected. Closing the dialog raises the cancel
 * chain and serializes the store.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using App.Controls2;
using App.Resources;
using App.Storage;

namespace Reporting
{
	/// <summary>
	/// Список элементов и контролы работы со списком
	/// </summary>
	public class EntryListControl : UserControl
	{		
		#region - Private Members -

		/// <summary>
		/// Mirrors entryList.SelectedIndex and is updated on every selection change.
		/// IsSelectedLocalEntry indexes the list with it, so it must hold a valid item index before
		/// that call; the starting value of -1 is not one.
		/// </summary>
		private int selectedIndex = -1;
		private Button addButton;
		private Button openButton;
		private Button copyButton;
		private Button deleteButton;
		private ListBox entryList;

		/// <summary>
		/// Локальные элементы, переданные в диалог
		/// </summary>
		private ArrayList localEntries = new ArrayList();
		private Container components;
		/// <summary>
		/// Holds the local entries first and then the store entries, in the order FillList added
		/// them. The list box is sorted, so its item positions do not match this array; FindIndex
		/// maps a displayed label back to a position here.
		/// </summary>
		private NamedGroup[] entries;
		/// <summary>
		/// Set only by LoadEntries. Every store access (GetStore, GetTitle, GetLayout) goes through
		/// it, so it must be assigned before the list is filled.
		/// </summary>
		private IBalanceSource storageSource;

		/// <summary>
		/// Проверка, является ли элемент с указанным именем локальным.
		/// </summary>
		internal bool ContainsLocalEntry(string adr)
		{
			// An empty name is never local. A name starting with '*' has each StringTable.Oc()
			// text replaced by StringTable.ao() before the labels are compared.
			if(adr != string.Empty)
			{
				if(adr[0] == '*')
					adr = adr.Replace(StringTable.Oc(), StringTable.ao());

				foreach(NamedGroup ae in localEntries)
					if(ae.Label == adr)
						return true;
			}

			return false;
		}

		private static string defaultNamePrefix = StringTable.Bau();
		private OperationRequestedHandler operationRequested;
		private SelectionChangedHandler selectionChanged;
		private EventHandler entriesChanged;
		private EventHandler cancelled;

		/// <summary>
		/// Извещение об отмене.
		/// </summary>
		protected void RaiseCancelled(object sender, EventArgs e)
		{
			// The cancelled delegate is invoked without a null check, so at least one handler must
			// be added through AddCancelled before the dialog closes.
			cancelled(this, new EventArgs());
		}
		/// <summary>
		/// OnAddClick compares the store count to this value only for equality.
		/// </summary>
		public static int MaxEntries = 20;

		/// <summary>
		/// Returns the position in entries of the first label that equals adr, or -1 for an empty
		/// name or no match. Names starting with '*' get the same text replacement as in
		/// ContainsLocalEntry, so a displayed label can be looked up directly.
		/// </summary>
		private int FindIndex(string adr)
		{
			int i = 0;
			if(adr != string.Empty)
			{
				if(adr[0] == '*')
					adr = adr.Replace(StringTable.Oc(), StringTable.ao());
				foreach(NamedGroup fe in entries)
				{
					if(fe.Label == adr)
					{
						return i;
					}
					i++;
				}
			}
			return -1;
		}
		/// <summary>
		/// Перечень имён элементов
		/// </summary>
		private string[] GetEntryNames()
		{
			// Returns null rather than an empty array when the list has never been filled.
			// NextUniqueName treats that as having no names to avoid.
			string[] names = null;

			if(entries != null)
			{
				names = new string[entries.Length];
				for(int i=0;i<entries.Length;i++)
					names[i] = entries[i].Label;
			}
			return names;
		}

		/// <summary>
		/// Заполнение списка
		/// </summary>
		private void FillList(string locAdr)
		{
			// Rebuilds the list from scratch on every call: local entries are shown with the
			// StringTable.Oc() text in front, and store entries are shown by their bare label.
			entryList.Items.Clear();

			ArrayList arr = GetStore().GetList(GetTitle());

			// если нет
			if((arr == null || arr.Count == 0) && (localEntries == null || localEntries.Count == 0))
			{
				openButton.Enabled = false;
				deleteButton.Enabled = false;

				selectionChanged(this, new EntrySelectedEventArgs(null, false));
				return;
			}

			int count = ((arr==null)? 0:arr.Count) + ((localEntries==null)? 0:localEntries.Count);
			entries = new NamedGroup[count];
			int pos = 0;

			// если есть локальные элементы
			if(localEntries != null)
			{
				for(pos=0; pos < localEntries.Count; pos++)
				{
					entries[pos] = (NamedGroup)localEntries[pos];
					entryList.Items.Add(StringTable.Oc() + entries[pos].Label);
				}
			}

			// если есть элементы хранилища
			if(arr != null)
			{
				foreach(NamedGroup file in arr)
				{
					entries[pos++] = file;
					entryList.Items.Add(file.Label);
				}
			}

			// Sorting reorders the items after they were added, which is why indices are looked up
			// by label below instead of being reused from the loop.
			entryList.Sorted = true;

			int pos_ = entryList.Items.IndexOf(locAdr);
			// Selects the requested item, or the first item when locAdr is not among the displayed
			// texts. Changing the selection also runs OnListSelectedIndexChanged.
			entryList.SelectedIndex = pos_==-1?0:pos_;			

			int pos2_ = FindIndex(locAdr);

			// When locAdr matches neither a displayed text nor a stored label (for example
			// string.Empty), the entry under the first sorted item is reported.
			if(pos_==-1 && pos2_==-1)
			{
				// пытаемся найти по первому элементу
				pos2_ = FindIndex(entryList.Items[0].ToString());
			}

			// Subscribers receive a copy of the entry and whether the selected item is local.
			selectionChanged(this, new EntrySelectedEventArgs(new NamedGroup(entries[pos2_]), IsSelectedLocalEntry()));
		}
		
		SettingsStore GetStore()
		{
			return storageSource.GetSource();
		}

		string GetTitle()
		{
			return storageSource.GetTitle();
		}

		SchemaTree GetLayout()
		{
			return storageSource.GetLayout();
		}

		/// <summary>
		/// Подбор имени, которого ещё нет в списке.
		/// </summary>
		internal string NextUniqueName()
		{
			// Candidates are the prefix, the StringTable.d() text and a counter starting at 1.
			// After each collision the counter is bumped and the scan starts over. Example: if
			// names holding counters 1 and 2 both exist, the loop runs three passes and returns
			// the candidate with counter 3.
			string[] names = GetEntryNames();
			int number = 1;
			string candidate = defaultNamePrefix + StringTable.d() + number.ToString();

			// When there are no names, the loop is skipped and the counter-1 candidate is
			// returned.
			bool taken = names != null;
			while(taken)
			{
				taken = false;
				foreach(string existing in names)
				{
					if(candidate.CompareTo(existing) == 0)
					{
						number++;
						candidate = defaultNamePrefix + StringTable.d() + number.ToString();
						taken = true;
						break;
					}
				}
			}

			return candidate;
		}

		/// <summary>
		/// Возвращает индекс выбранного элемента списка.
		/// </summary>
		internal int GetSelectedIndex()
		{
			return selectedIndex;
		}

		/// <summary>
		/// Устанавливает значение индекса выбранного элемента списка.
		/// </summary>
		internal void SetSelectedIndex(int value)
		{
			selectedIndex = value;
		}
		
		/// <summary>
		/// Проверка является ли выбранный элемент локальным.
		/// </summary>
		internal bool IsSelectedLocalEntry()
		{
			// Checks the displayed text, prefix included, of the item at the stored index.
			return ContainsLocalEntry(entryList.Items[GetSelectedIndex()].ToString());
		}

		/// <summary>
		/// Подписка на события редактора
		/// </summary>
		internal void BindViewer(EntryEditor obj)
		{
			// After the editor submits, the list re-enables itself and reselects the submitted
			// text.
			obj.AddSubmitted(new EntryEditor.TextSubmittedHandler(this.OnRefreshRequested));
		}
		
		/// <summary>
		/// Подписка на события диалога
		/// </summary>
		internal void BindDialog(EntryDialog obj)
		{
			// Registers LoadEntries as the handler the dialog raises to deliver its entries and
			// source, and routes the dialog's close to the cancelled event.
			obj.AddDataLoading(new EntryDialog.DataLoadingHandler(this.LoadEntries));
			obj.AddClosed(new EventHandler(this.RaiseCancelled));
		}

		/// <summary>
		/// Текущий выделенный элемент
		/// </summary>
		public NamedGroup GetSelectedEntry()
		{
			// Returns null only when there are no entries. Otherwise the selected item's text must
			// resolve through FindIndex, because an index of -1 would fail here.
			if(entries == null || entries.Length == 0)
				return null;

			return entries[this.FindIndex(entryList.Items[entryList.SelectedIndex].ToString())];
		}
		#endregion

		public void AddOperationRequested(OperationRequestedHandler handler)
		{
			// Lock-free subscribe: the new delegate is stored only if the field still holds the
			// value that was read, and the loop retries if another thread changed it in between.
			// The other Add and Remove methods of this control follow the same pattern.
			OperationRequestedHandler current;
			OperationRequestedHandler value;
			do
			{
				current = this.operationRequested;
				value = (OperationRequestedHandler)Delegate.Combine(current, handler);
			}
			while (current != Interlocked.CompareExchange<OperationRequestedHandler>(ref this.operationRequested, value, current));
		}

		public void RemoveOperationRequested(OperationRequestedHandler handler)
		{
			OperationRequestedHandler current;
			OperationRequestedHandler value;
			do
			{
				current = this.operationRequested;
				value = (OperationRequestedHandler)Delegate.Remove(current, handler);
			}
			while (current != Interlocked.CompareExchange<OperationRequestedHandler>(ref this.operationRequested, value, current));
		}
		
		public void AddSelectionChanged(SelectionChangedHandler handler)
		{
			SelectionChangedHandler current;
			SelectionChangedHandler value;
			do
			{
				current = this.selectionChanged;
				value = (SelectionChangedHandler)Delegate.Combine(current, handler);
			}
			while (current != Interlocked.CompareExchange<SelectionChangedHandler>(ref this.selectionChanged, value, current));
		}

		public void RemoveSelectionChanged(SelectionChangedHandler handler)
		{
			SelectionChangedHandler current;
			SelectionChangedHandler value;
			do
			{
				current = this.selectionChanged;
				value = (SelectionChangedHandler)Delegate.Remove(current, handler);
			}
			while (current != Interlocked.CompareExchange<SelectionChangedHandler>(ref this.selectionChanged, value, current));
		}

		public void AddEntriesChanged(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler value;
			do
			{
				eventHandler = entriesChanged;
				value = (EventHandler)Delegate.Combine(eventHandler, handler);
			}
			while (eventHandler != Interlocked.CompareExchange<EventHandler>(ref this.entriesChanged, value, eventHandler));
		}

		public void RemoveEntriesChanged(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler value;
			do
			{
				eventHandler = entriesChanged;
				value = (EventHandler)Delegate.Remove(eventHandler, handler);
			}
			while (eventHandler != Interlocked.CompareExchange<EventHandler>(ref this.entriesChanged, value, eventHandler));
		}

		public void AddCancelled(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler value;
			do
			{
				eventHandler = cancelled;
				value = (EventHandler)Delegate.Combine(eventHandler, handler);
			}
			while (eventHandler != Interlocked.CompareExchange<EventHandler>(ref this.cancelled, value, eventHandler));
		}

		public void RemoveCancelled(EventHandler handler)
		{
			EventHandler eventHandler;
			EventHandler value;
			do
			{
				eventHandler = cancelled;
				value = (EventHandler)Delegate.Remove(eventHandler, handler);
			}
			while (eventHandler != Interlocked.CompareExchange<EventHandler>(ref this.cancelled, value, eventHandler));
		}

		public EntryListControl()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Инициализация компонента.
		/// </summary>
		private void InitializeComponent()
		{
			entryList = new ListBox();
			addButton = new Button();
			openButton = new Button();
			deleteButton = new Button();
			copyButton = new Button();
			this.SuspendLayout();
			
			this.entryList.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom
				| AnchorStyles.Left | AnchorStyles.Right);
			this.entryList.HorizontalScrollbar = true;
			this.entryList.Location = new Point(10, 10);
			this.entryList.Name = StringTable.BaP();
			this.entryList.Size = new Size(175, 264);
			this.entryList.TabIndex = 0;
			this.entryList.KeyDown += new KeyEventHandler(this.OnListKeyDown);
			this.entryList.DoubleClick += new EventHandler(this.OnListDoubleClick);
			this.entryList.SelectedIndexChanged += new EventHandler(this.OnListSelectedIndexChanged);
			
			this.addButton.FlatStyle = FlatStyle.System;
			this.addButton.Location = new Point(10, 280);
			this.addButton.Name = StringTable.Bap();
			this.addButton.Size = new Size(175, 23);
			this.addButton.TabIndex = 1;
			this.addButton.Text = StringTable.kg();
			this.addButton.Click += new EventHandler(this.OnAddClick);
			
			this.openButton.FlatStyle = FlatStyle.System;
			this.openButton.Location = new Point(10, 335);
			this.openButton.Name = StringTable.BaQ();
			this.openButton.Size = new Size(175, 24);
			this.openButton.TabIndex = 3;
			this.openButton.Text = StringTable.Baq();
			this.openButton.Click += new EventHandler(this.OnOpenClick);
			
			this.deleteButton.FlatStyle = FlatStyle.System;
			this.deleteButton.Location = new Point(10, 363);
			this.deleteButton.Name = StringTable.BaR();
			this.deleteButton.Size = new Size(175, 23);
			this.deleteButton.TabIndex = 4;
			this.deleteButton.Text = StringTable.kf();
			this.deleteButton.Click += new EventHandler(this.OnDeleteClick);
			
			this.copyButton.FlatStyle = FlatStyle.System;
			this.copyButton.Location = new Point(10, 307);
			this.copyButton.Name = StringTable.Bar();
			this.copyButton.Size = new Size(175, 23);
			this.copyButton.TabIndex = 2;
			this.copyButton.Text = StringTable.BaS();
			this.copyButton.Click += new EventHandler(this.OnCopyClick);
			
			this.Controls.Add(this.copyButton);
			this.Controls.Add(this.deleteButton);
			this.Controls.Add(this.openButton);
			this.Controls.Add(this.addButton);
			this.Controls.Add(this.entryList);
			this.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular,
				GraphicsUnit.Point, 204);
			this.Name = StringTable.Bas();
			this.Size = new Size(190, 400);
			this.ResumeLayout(false);
		}

		public void LoadEntries(object sender, DialogDataEventArgs args)
		{
			// A null collection keeps the previous local entries. A non-null one replaces them
			// with a fresh copy and resets the stored index to 0.
			if(args.Entries != null)
			{
				localEntries = new ArrayList();
				foreach(NamedGroup file in args.Entries)
					localEntries.Add(file);
				SetSelectedIndex(0);
			}

			// The source must be assigned before FillList, which reads the store through it.
			storageSource = args.Context;
			FillList(string.Empty);
		}
		
		/// <summary>
		/// Вызов обновления списка
		/// </summary>
		internal void Refresh(string locAdr)
		{
			FillList(locAdr);
			// Unlike DeleteSelected, this path also notifies entriesChanged subscribers; at least
			// one must be registered, since there is no null check.
			entriesChanged(this, new EventArgs());
		}

		/// <summary>
		/// Открытие выбранного элемента
		/// </summary>
		private void OnOpenClick(object sender, EventArgs e)
		{
			// элемент
			NamedGroup file = null;
			// A copy of the selection is sent, so the receiver does not edit the listed object
			// directly.
			file = new NamedGroup(GetSelectedEntry());
			
			// The control stays disabled until OnRefreshRequested runs after the editor submits.
			Enabled = false;
			
			operationRequested(this, new EntryActionEventArgs(file, FilterLevel.Simple, storageSource));
		}
		
		/// <summary>
		/// Копирование локального элемента или открытие элемента хранилища
		/// </summary>
		private void OnListDoubleClick(object sender, EventArgs e)
		{
			// Local entries cannot be opened, so double-clicking one starts a copy instead.
			if (IsSelectedLocalEntry() == true)
				OnCopyClick(sender, e);
			else
				OnOpenClick(sender, e);
		}
		
		/// <summary>
		/// Добавление нового элемента
		/// </summary>
		private void OnAddClick(object sender, EventArgs e)
		{
			// When the store already holds exactly MaxEntries entries under this title, the user
			// is warned and the list is refilled with the first item selected, and no entry is
			// created.
			if (GetStore().CountEntries(GetTitle()) == MaxEntries)
			{
				global::AmaCore.MessageDisplay.ShowWarning(this, StringTable.BaT()
					+ MaxEntries + StringTable.BJ()
					+ Environment.NewLine + StringTable.Bat());

				Refresh(string.Empty);
				return;
			}
			// элемент
			NamedGroup file = null;
			file = new NamedGroup(GetLayout(), NextUniqueName());
			
			Enabled = false;

            this.operationRequested(this, new EntryActionEventArgs(file, FilterLevel.None, storageSource));
		}

		/// <summary>
		/// Создание нового элемента по образцу выбранного
		/// </summary>
		private void OnCopyClick(object sender, EventArgs e)
		{
			// элемент
			NamedGroup file = null;
			file = new NamedGroup(GetLayout(), NextUniqueName());

			// ArrayList.Clone is shallow: the new entry gets its own list, but the item objects
			// are shared with the selected entry.
			file.Items = (ArrayList)GetSelectedEntry().Items.Clone();

			Enabled = false;
			
			operationRequested(this, new EntryActionEventArgs(file, FilterLevel.Advanced, storageSource));
		}

		/// <summary>
		/// Удаление элемента кнопкой
		/// </summary>
		private void OnDeleteClick(object sender, EventArgs e)
		{
			DeleteSelected();
		}

		/// <summary>
		/// Выделение другого элемента.
		/// </summary>
		private void OnListSelectedIndexChanged(object sender, EventArgs e)
		{
			SetSelectedIndex(entryList.SelectedIndex);
			
			// Local entries can be neither opened nor deleted from the store, so both buttons
			// follow the local flag of the new selection.
			if(IsSelectedLocalEntry() == true)
			{
				deleteButton.Enabled = false;
				openButton.Enabled = false;
			}
			else
			{
				deleteButton.Enabled = true;
				openButton.Enabled = true;
			}
			
			selectionChanged(this, new EntrySelectedEventArgs(GetSelectedEntry(), IsSelectedLocalEntry()));
		}

		/// <summary>
		/// Удаление элемента клавишей Delete
		/// </summary>
		private void OnListKeyDown(object sender, KeyEventArgs e)
		{
			// если нажата кнопка удаления и выделен элемент хранилища, то
			//	вызываем метод удаления для удаления выделенного элемента
			if (e.KeyCode == Keys.Delete && IsSelectedLocalEntry() == false)
				DeleteSelected();
		}
		
		/// <summary>
		/// Удаление элемента
		/// </summary>
		void DeleteSelected()
		{
			// The prompt shows the selected label. Only after confirmation is the entry removed
			// from the store under the current title, and the list is refilled with the first item
			// selected.
			if (global::AmaCore.MessageDisplay.ConfirmYesNo(this, StringTable.BaU()
				+ GetSelectedEntry().Label))
			{
				// удаление элемента
				GetStore().RemoveEntry(GetTitle(), GetSelectedEntry().Label);

				// обновление списка
				SetSelectedIndex(0);
				FillList(string.Empty);
			}
		}

		public void OnRefreshRequested(object sender, TextEventArgs args)
		{
			// Re-enables the control that the add, copy and open actions disabled, then refills
			// the list with args.Text selected.
			Enabled = true;
			
			Refresh(args.Text);
		}

		public delegate void OperationRequestedHandler(object sender, EntryActionEventArgs args);

		public delegate void SelectionChangedHandler(object sender, EntrySelectedEventArgs args);
	}

	/// <summary>
	/// Аргументы выделения элемента или удаления выделения
	/// </summary>
	public class EntrySelectedEventArgs : EventArgs
	{
		/// <summary>
		/// Элемент
		/// </summary>
		public NamedGroup SelectedEntry;

		/// <summary>
		/// Признак локального элемента
		/// </summary>
		public bool IsSelected;
		
		/// <summary>
		/// Конструктор.
		/// </summary>
		public EntrySelectedEventArgs( NamedGroup file, bool presenceFl)
		{
			// IsSelected carries the local flag from IsSelectedLocalEntry, not whether anything is
			// selected.
			SelectedEntry = file;
			IsSelected = presenceFl;
		}
	}

	/// <summary>
	/// Аргументы добавления, открытия или копирования элемента
	/// </summary>
	public class EntryActionEventArgs : EventArgs
	{
		/// <summary>
		/// Элемент
		/// </summary>
		public NamedGroup TargetEntry;

		/// <summary>
		/// Тип действия с элементом
		/// </summary>
		public FilterLevel Operation;
		
		/// <summary>
		/// Ссылка на хранилище
		/// </summary>
		public IBalanceSource Context;
		
		/// <summary>
		/// Конструктор.
		/// </summary>
		public EntryActionEventArgs( NamedGroup file, FilterLevel typeAct, IBalanceSource st)
		{
			TargetEntry = file;
			Operation = typeAct;
			Context = st;
		}
	}
		
	/// <summary>
	/// Форма выбора элемента
	/// </summary>
	public class EntryDialog : Form
	{
		private EntryListControl listControl;
		private EntryDetailsPanel detailsPanel;
		private Container components;
		private EntryEditor editor;
		private Button okButton;
		private Button cancelButton;
		
		private EntryDialogContext dialogContext;
		private NamedGroup result;
		private DataLoadingHandler dataLoading;
		private EventHandler closed;
		public NamedGroup GetResult()
		{
			// Returns a fresh copy of the entry captured in OnOkClick.
			return new NamedGroup(result);
		}

		public void AddDataLoading(DataLoadingHandler handler)
		{
			// Unlike the list control's subscriptions, these Add and Remove methods update the
			// field without the compare-exchange retry.
			this.dataLoading = (DataLoadingHandler)Delegate.Combine(this.dataLoading, handler);
		}

		public void RemoveDataLoading(DataLoadingHandler handler)
		{
			this.dataLoading = (DataLoadingHandler)Delegate.Remove(this.dataLoading, handler);
		}

		public void AddClosed(EventHandler handler)
		{
			this.closed = (EventHandler)Delegate.Combine(this.closed, handler);
		}

		public void RemoveClosed(EventHandler handler)
		{
			this.closed = (EventHandler)Delegate.Remove(this.closed, handler);
		}
		
		/// <summary>
		/// Инициализация
		/// </summary>
		public void LoadDialog()
		{
			Text = StringTable.BaV();

			// The bindings must come before the dataLoading call at the end. That call reaches
			// EntryListControl.LoadEntries only because BindDialog registered it, and filling the
			// list raises selectionChanged.
			detailsPanel.AttachNotifier(listControl);
            detailsPanel.Enabled = true;
            
            listControl.BindViewer(editor);
            listControl.BindDialog(this);
            listControl.AddOperationRequested(new EntryListControl.OperationRequestedHandler(this.OnOperationRequested));
            
			editor.Visible = false;
			// The editor gets the list control, which exposes NextUniqueName and
			// ContainsLocalEntry.
			editor.AttachNameValidator(listControl);
			editor.DialogContext = dialogContext.Tag;
			editor.AddSubmitted(new EntryEditor.TextSubmittedHandler(this.OnEditorSubmitted));

            // Width is the list width plus the editor width, 190 + 500 = 690, and height is the
            // list's 400. This replaces the 687 by 399 set in InitializeComponent.
            Size rzj = new Size(
				listControl.Size.Width + editor.Size.Width,
				listControl.Size.Height);

			ClientSize = rzj;
			
			MaximizeBox = false;
			MinimizeBox = false;

			// Sends the caller's entries and source to the list control, which fills the list and
			// selects the first item.
			dataLoading(this, new DialogDataEventArgs(GetEntries(), GetSource()));
		}

		public EntryDialog(EntryDialogContext data)
		{
			InitializeComponent();
			// The context must be stored before LoadDialog, which reads Tag, Entries and Context
			// from it.
			dialogContext = data;
			LoadDialog();
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private ICollection GetEntries()
		{
			return dialogContext.Entries;
		}
		private int GetSelectedIndex()
		{
			return dialogContext.SelectedIndex;
		}

		private IBalanceSource GetSource()
		{
			return dialogContext.Context;
		}
		private SettingsStore GetStore()
		{
			return GetSource().GetSource();
		}

		/// <summary>
		/// Инициализация компонента.
		/// </summary>
		private void InitializeComponent()
		{
			listControl = new EntryListControl();
			detailsPanel = new EntryDetailsPanel();
			editor = new EntryEditor();
			okButton = new Button();
			cancelButton = new Button();
			SuspendLayout();
			// 
			// listControl
			// 
			listControl.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom
				| AnchorStyles.Left);
			listControl.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular,
				GraphicsUnit.Point, 204);
			listControl.Location = new Point(0, 0);
			listControl.Name = StringTable.Bav();
			listControl.Size = new Size(190, 400);
			listControl.TabIndex = 0;
			// 
			// detailsPanel
			// 
			detailsPanel.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom
				| AnchorStyles.Left | AnchorStyles.Right);
			detailsPanel.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular,
				GraphicsUnit.Point, 204);
			detailsPanel.Location = new Point(190, 0);
			detailsPanel.Name = StringTable.BaW();
			detailsPanel.Size = new Size(298, 400);
			detailsPanel.TabIndex = 3;
			// 
			// editor
			// 
			editor.Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular,
				GraphicsUnit.Point, 204);
			editor.Location = new Point(190, 0);
			editor.Name = StringTable.Baw();
			editor.Size = new Size(500, 400);
			editor.TabIndex = 6;
			// 
			// okButton
			// 
			okButton.FlatStyle = FlatStyle.System;
			okButton.Location = new Point(495, 330);
			okButton.Name = StringTable.BaX();
			okButton.Size = new Size(184, 24);
			okButton.TabIndex = 7;
			okButton.Text = StringTable.Bax();
			okButton.Click += new EventHandler(this.OnOkClick);
			// 
			// cancelButton
			// 
			cancelButton.DialogResult = DialogResult.Cancel;
			cancelButton.FlatStyle = FlatStyle.System;
			cancelButton.Location = new Point(495, 362);
			cancelButton.Name = StringTable.Bag();
			cancelButton.Size = new Size(184, 24);
			cancelButton.TabIndex = 8;
			cancelButton.Text = StringTable.BaH();
			// 
			// EntryDialog
			// 
			AcceptButton = okButton;
			AutoScaleBaseSize = new Size(5, 14);
			CancelButton = cancelButton;
			ClientSize = new Size(687, 399);
			Controls.Add(cancelButton);
			Controls.Add(okButton);
			Controls.Add(listControl);
			Controls.Add(detailsPanel);
			Controls.Add(editor);
			Font = new Font(StringTable.bs(), 8.25F, FontStyle.Regular,
				GraphicsUnit.Point, 204);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = StringTable.BaY();
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Closed += new EventHandler(this.HandleClosed);
			ResumeLayout(false);
		}

		/// <summary>
		/// Обработчик закрытия формы.
		/// </summary>
		private void HandleClosed(object sender, EventArgs e)
		{
			// Raising closed runs EntryListControl.RaiseCancelled, and only then is the store
			// serialized.
			closed(this, new EventArgs());
			
			GetStore().Serialize2();
		}
		
		/// <summary>
		/// Обработчик запроса на добавление, открытие или копирование элемента.
		/// </summary>
		private void OnOperationRequested(object sender, EntryActionEventArgs acti)
		{
			// OK and Cancel are hidden while the editor works on an added, copied or opened entry.
			// OnEditorSubmitted shows them again.
			okButton.Visible = false;
			cancelButton.Visible = false;
		}

		/// <summary>
		/// Обработчик завершения работы редактора.
		/// </summary>
		private void OnEditorSubmitted(object sender, TextEventArgs args)
		{
			okButton.Visible = true;
			cancelButton.Visible = true;
		}
		
		#region - Delegate -
		public delegate void DataLoadingHandler(object sender, DialogDataEventArgs args);
		#endregion
		
		private void OnOkClick(object sender, EventArgs e)
		{
			// Stores a copy of the current selection for GetResult. Setting DialogResult then
			// closes the form when it is shown modally.
			result = new NamedGroup(listControl.GetSelectedEntry());
			
			DialogResult = DialogResult.OK;
		}
	}

	public class DialogDataEventArgs : EventArgs
	{
		/// <summary>
		/// Ссылка на загружаемые элементы
		/// </summary>
		public ICollection Entries;

		public IBalanceSource Context;

		public DialogDataEventArgs(ICollection files, IBalanceSource st)
		{
			this.Entries = files;
			Context = st;
		}
	}

	public class EntryDialogContext
	{
		/// <summary>
		/// Загружаемые элементы
		/// </summary>
		public System.Collections.ICollection Entries;
		
		/// <summary>
		/// Stored with the context, but LoadDialog passes only Entries, Context and Tag onward.
		/// </summary>
		public int SelectedIndex;
		
		/// <summary>
		/// Ссылка на хранилище
		/// </summary>
		public IBalanceSource Context;
		
		/// <summary>
		/// Passed unchanged to the editor as its DialogContext.
		/// </summary>
		public object Tag;

		public EntryDialogContext(System.Collections.ICollection data, int adrId,
			IBalanceSource st, object tag)
		{
			Entries = data;
			SelectedIndex = adrId;
			Context = st;
			Tag = tag;
		}
	}
}
