using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.ComponentModel;
using System.Collections.ObjectModel;

namespace GARTARO.Data.CS.DebtorWorkers.WorkerProps
{
    /// <summary>
    /// Ищет записи в комбобоксе по заданному свойству
    /// </summary>
    /// <remarks>Для корректной работы класса требуется сделать
    /// ItemsSource комбобокса в этот класс. Свойства класса используются
    /// как bindingSource для комбобокса</remarks>
    /// <typeparam name="T"></typeparam>
    public class ComboBoxFinder<T> : INotifyPropertyChanged
    {
        #region Поля
        private IEnumerable<T> _cache;              //Закэшированная коллекция для комбобокса

        private string _searchText = string.Empty;   //Свойство Text для комбобокса

        private ObservableCollection<T> _results;    //Свойство ItemsSource для комбобокса
        private PropertyInfo _targetProperty;        //Свойство, по которому производится поиск (проверка Contains())
        #endregion

        /// <summary>
        /// Fails at once if T has no public property with this name, rather than on the first
        /// search.
        /// </summary>
        public ComboBoxFinder(IEnumerable<T> cache, string propName)
        {
            var type = typeof(T);
            _targetProperty = type.GetProperty(propName);
            if (_targetProperty == null)
                throw new NullReferenceException("Заданное свойство не найдено!");
            _cache = cache;
        }

        #region Публичные свойства
        public ObservableCollection<T> Results
        {
            get
            {
                // Until the first search, the list shows the whole cached collection.
                if (_results == null)
                {
                    _results = new ObservableCollection<T>(_cache);
                }
                return _results;
            }
            set
            {
                _results = value;
                OnPropertyChanged("Results");
            }
        }

        public string SearchText
        {
            get
            {
                return _searchText;
            }
            // Each change rebuilds Results by a case-insensitive substring match; an empty text
            // matches every item. A null property value or a null search text throws here.
            set
            {
                _searchText = value;
                Results = new ObservableCollection<T>(_cache.Where((t) =>
                {
                    return _targetProperty.GetValue(t, null).ToString().ToLower().Contains(value.ToLower());
                }));
                OnPropertyChanged("SearchText");
            }
        }        
        #endregion

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
