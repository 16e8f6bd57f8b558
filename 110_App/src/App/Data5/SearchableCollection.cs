using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace App.Data5;

/* A generic class that wraps an IEnumerable<T> in an ObservableCollection<T> and provides various methods.
 */
public class SearchableCollection<TDataType> : INotifyPropertyChanged
{
    public SearchableCollection(IEnumerable<TDataType> items, string property)
    {
        // The filter starts empty, so FilterText reads as an empty string before any search is
        // set.
        _lastSearchField = string.Empty;
        
        var tempType = typeof (TDataType);
        // The property is looked up once by name; a misspelt name fails here rather than at every
        // search.
        _searchPropertyInfo = tempType.GetProperty(property);
        if (_searchPropertyInfo == null) // Не правильное имя свойство 
        {
            throw new NullReferenceException("Incorrect property name");
        }
        _list = items;
    }

    // Обертка для свойства
    public ObservableCollection<TDataType> Items
    {
        get
        {
            if (_filterList == null)
            {
                // The unfiltered view is built lazily on first read, so a filter set earlier takes
                // its place.
                _filterList = new ObservableCollection<TDataType>(_list);
            }
            return _filterList;
        }
        set
        {
            _filterList = value;
            this.__OnPropertyChanged("Items");
        }
    }

    // Обертка для свойства
    // Устанавливает фильтр для объекта
    public string FilterText
    {
        get
        {
            return _lastSearchField;
        }
        set
        {
            _lastSearchField = value; // Значение фильтра
            // Each filter rebuilds the whole collection from the source list, matching
            // case-insensitively on the property's ToString; items whose property is null never
            // match.
            Items = new ObservableCollection<TDataType>(_list.Where(item => 
            {
                // Считываем значение свойства по его имени
                var tempValue = _searchPropertyInfo.GetValue(item, null);
                // An empty filter matches every non-null value, since every string contains "".
                return tempValue != null && tempValue.ToString().ToLower().Contains(value.ToLower()); // Ищем совпадения
            }));
            this.__OnPropertyChanged("_searchField");
        }
    }

    public event PropertyChangedEventHandler PropertyChanged;

    private void __OnPropertyChanged(string propertyName = "")
    {
        if (PropertyChanged != null)
        {
            // Сообщаем всем подписчикам об изменении, вызывая обработчик события на форме.
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
        private IEnumerable<TDataType> _list;
        private ObservableCollection<TDataType> _filterList;
        private string _lastSearchField;
        private PropertyInfo _searchPropertyInfo;
}
