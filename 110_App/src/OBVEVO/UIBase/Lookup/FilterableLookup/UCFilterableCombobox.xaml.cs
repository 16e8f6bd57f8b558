/*
 * Filters a WPF combo box's items by the typed text, matching a case-insensitive substring against
 * each item's display string. Setting Items copies the source and builds one display string per
 * item, read from the field or property named by DisplayMemberPath or else from ToString. Text
 * changes enqueue the search text, and a thread-pool worker filters only the latest queued text
 * under m_lock, then posts the result to ItemsContainer.Collection through the Dispatcher. Picking
 * the last list entry, or pressing the add button, counts as the add action: selection and text
 * are cleared and ResetRequested is raised.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Data;

namespace OBVEVO.UIBase.Lookup.FilterableLookup
{
    /// <summary>
    /// Interaction logic for UCFilterableCombobox.xaml
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public partial class UCFilterableCombobox : UserControl
    {
        #region fields

        /// <summary>
        /// Guards the queue, the searching flag and both item lists, which the thread-pool worker
        /// reads while the UI thread may replace them.
        /// </summary>
        private readonly object m_lock = new object();
        /// <summary>
        /// Index i here pairs with index i of m_itemSourcePresentations, and FilterItems and
        /// SelectItemByPresentation rely on that pairing.
        /// </summary>
        private List<object> m_itemSource;
        private List<string> m_itemSourcePresentations;
        private string General_DisplayMemberPath;
        /// <summary>
        /// Set while a worker is scheduled or running, so text queued during that time is picked up
        /// by the running worker instead of starting another.
        /// </summary>
        private bool m_isSearching = false;
        /// <summary>
        /// Pending search texts; only the most recently enqueued one is ever filtered, and the
        /// earlier ones are dropped.
        /// </summary>
        private Queue<string> m_queuedText = new Queue<string>();

        #endregion

        #region methods

        /// <summary>
        ///	Инициализация панели
        /// </summary>
        public UCFilterableCombobox()
        {
            InitializeComponent();
        }

        /// <summary>
        ///	Настройка/получение источника элементов для отображения
        /// </summary>
        public IEnumerable<object> Items
        {
            get { return m_itemSource; }
            set
            {
                // Добавляем синхронизацию, иначе можно словить эксепшен, так как TextChanged событие рабоает в отдельном потоке
                IEnumerable<object> oNewSource = value;
                // A null assignment is ignored and the previous items stay in place.
                if (oNewSource != null)
                {
                    lock (m_lock)
                    {
                        // Queued searches are dropped because they refer to the old list.
                        m_queuedText.Clear();
                        m_isSearching = false;

                        // ToList makes a separate list, so later changes to the caller's sequence
                        // cannot break the index pairing with the presentations.
                        m_itemSource = oNewSource.ToList();
                        // Заружаем отображамые представления элементов
                        m_itemSourcePresentations = GetItemsValues(m_itemSource);
                        // The new items are shown unfiltered right away.
                        ItemsContainer.Collection = m_itemSource;
                    }
                }
            }
        }

        /// <summary>
        ///	Создает список отображаемых представлений элементов
        /// </summary>
        private List<string> GetItemsValues(IEnumerable<object> items)
        {
            // Returns null for null input, otherwise one string per item in the same order.
            return items?.Select(item => GetItemValue(item)).ToList();
        }

        /// <summary>
        ///	Вычисляет свойство элемента в соответствии с указанным свойством отображения
        /// </summary>
        private string GetItemValue(object item)
        {
            // Если указано отображаемое поле - ищем
            if (item == null) return string.Empty;
            // Example: with DisplayMemberPath "Name" and an item whose Name property is null, the
            // result is an empty string; a path that names no public field or property, or names a
            // method, falls through to ToString.
            if (!string.IsNullOrEmpty(DisplayMemberPath))
            {
                // Only the kind of the first public member with exactly this name is checked.
                System.Reflection.MemberInfo[] properties = item.GetType().GetMember(DisplayMemberPath);
                if (properties.Length > 0)
                {
                    switch (properties[0].MemberType)
                    {
                        case System.Reflection.MemberTypes.Field:
                            // Извлекаем по полю
                            System.Reflection.FieldInfo fieldInfo = item.GetType().GetField(DisplayMemberPath);
                            if (fieldInfo != null)
                            {
                                return fieldInfo.GetValue(item)?.ToString() ?? string.Empty;
                            }
                            break;
                        case System.Reflection.MemberTypes.Property:
                            // Извлекаем по свойству
                            System.Reflection.PropertyInfo propertyInfo = item.GetType().GetProperty(DisplayMemberPath);
                            if (propertyInfo != null)
                            {
                                return propertyInfo.GetValue(item, null)?.ToString() ?? string.Empty;
                            }
                            break;
                    }
                }
            }
            // Если не выгружено, вызываем обычный ToString
            return item.ToString();
        }

        /// <summary>
        ///	Настройка/получение поля для отображения в выпадающем списке
        /// </summary>
        public string DisplayMemberPath
        {
            get { return General_DisplayMemberPath; }
            set
            {
                lock (m_lock)
                {
                    General_DisplayMemberPath = value;
                    SearchBox.DisplayMemberPath = value;
                    // Presentations are rebuilt so filtering uses the new member; with no items
                    // yet this stores null, which FilterItems treats as show all.
                    m_itemSourcePresentations = GetItemsValues(m_itemSource);
                }
            }
        }

        /// <summary>
        ///	Получение/настройка текста поиска
        /// </summary>
        public string SearchText
        {
            get { return SearchBox.Text; }
            set
            {
                // A non-empty value first selects the first item whose display string equals it
                // exactly and case-sensitively; without a match the selection stays as it is.
                if (!string.IsNullOrEmpty(value))
                {
                    // Выбираем подходящий
                    SelectItemByPresentation(value);
                }

                // Записываем поисковой тест
                if ((SearchBox.Text ?? string.Empty) != (value ?? string.Empty))
                {
                    SearchBox.Text = value;
                    TextEditor.Text = value;
                }
            }
        }

        /// <summary>
        /// Sets the text, then queues an empty search; because the worker filters only the last
        /// queued text, the whole list is shown rather than one narrowed to the new text.
        /// </summary>
        public void SetSearchText(string value)
        {
            SearchText = value;
            ClearSearch();
        }

        /// <summary>
        ///	Выбирает элемент по его отображаемому представлению
        /// </summary>
        private void SelectItemByPresentation(string presentation)
        {
            // Ищем подходящий
            for (int i = 0, loopTo = m_itemSourcePresentations.Count - 1; i <= loopTo; i++)
            {
                // Linear scan; when display strings repeat, the first match wins.
                if (m_itemSourcePresentations[i] == presentation)
                {
                    SearchBox.SelectedItem = m_itemSource[i];
                    return;
                }
            }
        }

        /// <summary>
        ///	Сбрасывает фильтр, отображая все элементы
        /// </summary>
        public void ClearSearch()
        {
            // Empty text makes FilterItems return the full item list.
            DelaySearch(string.Empty);
        }

        /// <summary>
        ///	Запускает поиск по текущему тексту
        /// </summary>
        public void RequestSearch()
        {
            // Queues the combo box's current text for filtering.
            ResetSearch();
        }
        #endregion

        #region properties

        /// <summary>
        ///	Получение выбранного значения
        /// </summary>
        public object SelectedValue
        {
            get { return SearchBox.SelectedValue; }
        }

        /// <summary>
        ///	Получение/настройка контента кнопки добавления элемента
        /// </summary>
        public string ButtonText
        {
            // Convert.ToString turns null content into an empty string.
            get { return Convert.ToString(AddItemButton.Content); }
            set { AddItemButton.Content = value; }
        }

        /// <summary>
        ///	Получение/настройка текста "подсказки"
        /// </summary>
        public string PlaceholderText
        {
            get { return Placeholder.Text; }
            set { Placeholder.Text = value; }
        }

        /// <summary>
        /// Looks up the editable TextBox in the combo box template by its part name; the cast
        /// yields null if the part is missing or not a TextBox.
        /// </summary>
        private TextBox TextEditor
        {
            get { return SearchBox.Template.FindName("PART_EditableTextBox", SearchBox) as TextBox; }
        }

        #endregion

        #region OnSelected

        /// <summary>
        /// Raised after the add action, once selection and text have been cleared.
        /// </summary>
        public event Action ResetRequested;

        /// <summary>
        ///	Данная функция должна быть вызвана, если какой-либо элемент коллекции выбран
        /// </summary>        
        private void OnItemSelected()
        {
            // Очищаем поисковый текст
            ClearTextField();

            // Вызываем обработчик
            if (ResetRequested != null)
            {
                ResetRequested();
            }
        }

        /// <summary>
        /// The last entry of the combo box's list is taken as the add entry: with 5 items index 4
        /// counts, and -1 (no selection) never does.
        /// </summary>
        private bool IsAddingButtonClicked()
        {
            if (SearchBox.SelectedIndex == -1)
                return false;
            return SearchBox.SelectedIndex == SearchBox.Items.Count - 1;
        }

        private void ClearTextField()
        {
            // Selection is reset before SearchText is set to null, so that setter skips item
            // matching and clears both text boxes if they held text.
            SearchBox.SelectedItem = null;
            SearchBox.SelectedIndex = -1;
            // Запускаем обработку их элементов
            SearchText = null;

            AddItemButton.IsHitTestVisible = false;
            AddItemButton.IsHitTestVisible = true;
        }
        #endregion

        #region Searching
        /// <summary>
        ///	Производит поиск в QueueProcessing методе по текущему тексту
        /// </summary>
        private void ResetSearch()
        {
            DelaySearch(SearchBox.Text);
        }

        /// <summary>
        /// Example: typing a, ab and abc quickly while a worker runs leaves all three queued, and
        /// the worker filters only abc.
        /// </summary>
        private void DelaySearch(string text)
        {
            lock (m_lock)
            {
                m_queuedText.Enqueue(text);
                if (!m_isSearching)
                {
                    m_isSearching = true;
                    ThreadPool.QueueUserWorkItem(o => { QueueProcessing(); });
                }
            }
        }

        /// <summary>
        ///	Производит очередь поиска. Позволяет избежать возможности найти один текст поиска, а в отображении
        ///	будет другой, так как обработка происходит последовательно с помощью очереди
        /// </summary>
        private void QueueProcessing()
        {
            // Runs on a thread-pool thread; filtering happens inside the lock so Items and
            // DisplayMemberPath cannot swap the lists in the middle of a scan.
            do
            {
                lock (m_lock)
                {
                    // WPF не позвоялет использовать другие потоки для работы с контролами, так как все исполянтся в разделяемом потоке
                    if (m_queuedText.Count > 0)
                    {
                        m_isSearching = true;
                        var text = string.Empty;

                        // Крутим очередь до конца
                        while (m_queuedText.Count > 0)
                        {
                            // Drains the queue so only the last text is filtered.
                            text = m_queuedText.Dequeue();
                        }

                        // Вызываем обработку
                        // Фильтруем все эдлементы
                        List<object> filteredSource = FilterItems(text);

                        // Подключаем их в список
                        Dispatcher.BeginInvoke(new Action(() =>
                            {
                                // Controls belong to the UI thread, so the filtered list is posted
                                // there and assigned later, outside the lock.
                                ItemsContainer.Collection = filteredSource;
                            }));

                    }
                }
            }
            while (IsQueueNotEmpty());


            // Checked again under the lock because text may be queued between the loop's last
            // check and here; if any arrived a new worker is scheduled, otherwise the flag is
            // cleared so the next DelaySearch starts one.
            lock (m_lock)
            {
                m_isSearching = m_queuedText.Count > 0;
                if (m_isSearching)
                {
                    ThreadPool.QueueUserWorkItem(o => { QueueProcessing(); });
                }
            }
        }

        private bool IsQueueNotEmpty()
        {
            lock (m_lock)
            {
                return m_queuedText.Count > 0;
            }
        }

        /// <summary>
        ///	Выбирает подходящие элементы
        /// </summary>
        private List<object> FilterItems(string searchPattern)
        {
            // An empty pattern, or presentations not built yet, returns the source list itself,
            // which is null if Items was never set.
            if (string.IsNullOrEmpty(searchPattern) || m_itemSourcePresentations == null)
                return m_itemSource;

            var fitItems = new List<object>();
            for (int i = 0, loopTo = m_itemSourcePresentations.Count - 1; i <= loopTo; i++)
            {
                // Example: pattern AN matches the presentations Banana and ant, but never an empty
                // presentation.
                if (IsPatternFit(m_itemSourcePresentations[i], searchPattern))
                {
                    fitItems.Add(m_itemSource[i]);
                }
            }
            return fitItems;
        }


        /// <summary>
        ///	Возвращает, подходит ли элемент поиску
        /// </summary>
        private bool IsPatternFit(string searchedText, string searchPattern)
        {
            // Items whose display string is empty never match.
            if (string.IsNullOrEmpty(searchedText))
                return false;
            if (string.IsNullOrEmpty(searchPattern))
                return false;
            // Ordinal, case-insensitive substring test.
            return searchedText.IndexOf(searchPattern, StringComparison.OrdinalIgnoreCase) != -1;

        }
        #endregion

        #region OnCurrentChanged

        /// <summary>
        /// Raised on each text change of the combo box, after any search is queued.
        /// </summary>
        public event EventHandler SearchTextChanged;

        #endregion

        #region EventHandler

        private void cmbSearch_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Without a selection every change is searched; with one, only text that differs from
            // the selected item's display string is searched, so the text shown for a chosen item
            // does not narrow the list to that item.
            if (SearchBox.SelectedItem == null)
            {
                ResetSearch();
            }
            else if (SearchBox.SelectedIndex != -1 && GetItemValue(SearchBox.SelectedItem) != SearchBox.Text)
            {
                ResetSearch();
            }

            if (SearchTextChanged != null)
            {
                SearchTextChanged(this, EventArgs.Empty);
            }
        }

        private void cmbSearch_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Typing opens the drop-down so the filtered items are visible.
            SearchBox.IsDropDownOpen = true;
        }
        /// <summary>
        /// Selection as of the previous SelectionChanged, put back when the add entry is picked.
        /// </summary>
        private object m_oldSelectedItem = null;
        /// <summary>
        ///	Обрабатывает выбор элемента
        /// </summary>
        private void cmbSearch_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Если кнопка добавления, то ничего не выбираем
            if (IsAddingButtonClicked())
            {
                // Оставляем выбранным старый элемент
                AddItemButton.IsEnabled = false;
                // The prior item is restored before OnItemSelected clears selection and text and
                // raises ResetRequested.
                SearchBox.SelectedItem = m_oldSelectedItem;
                OnItemSelected();
            }
            else
            {
                // Otherwise the add button is enabled only while the list is open, matching the
                // drop-down open and close handlers.
                AddItemButton.IsEnabled = SearchBox.IsDropDownOpen;
            }
            // Recorded after either branch, so after the add path it holds the selection that
            // OnItemSelected left.
            m_oldSelectedItem = SearchBox.SelectedItem;
        }
        private void cmbSearch_DropDownOpened(object sender, EventArgs e)
        {
            AddItemButton.IsEnabled = true;
        }

        private void cmbSearch_DropDownClosed(object sender, EventArgs e)
        {
            AddItemButton.IsEnabled = false;
        }

        /// <summary>
        /// Any key pressed on the add button triggers the add action in the tunneling preview
        /// phase, before the button handles the key itself.
        /// </summary>
        private void AddItemButton_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            OnItemSelected();
        }

        /// <summary>
        /// Any mouse button pressed on the add button triggers the add action the same way.
        /// </summary>
        private void AddItemButton_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            OnItemSelected();
        }

        #endregion

    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class StringEmptyVisibilityConverter : IValueConverter
    {
        /// <summary>
        /// Returns Visible for null or for a value whose text is empty, and Hidden otherwise, so
        /// the hidden element still keeps its layout space.
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            if (value == null || value.ToString() == string.Empty)
                return Visibility.Visible;
            return Visibility.Hidden;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Only one-way conversion is supported.
            throw new NotSupportedException();
        }
    }
}
