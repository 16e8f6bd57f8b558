using Accounts;

namespace App.Sync
{
    /// <summary>
    /// One row of the sync list: Key is the record name, Flags the kind of change, Value the record
    /// id (Guid.Empty for new records).
    /// </summary>
    public class SyncRow : ViewModelBase, IEntityProperties
    {
        private object _server_id;
        private string _cause;
        private ViewFlags _state;

        /// <summary>
        /// Id обновленной сущности
        /// </summary>
        public object Value
        {
            get { return _server_id; }
            set
            {
                _server_id = value;
                // The event names match the property names, so bound cells are
                // refreshed when a value changes after it is shown.
                RaisePropertyChanged("Value");
            }
        }

        public string Key
        {
            get { return _cause; }
            set
            {
                _cause = value;
                RaisePropertyChanged("Key");
            }
        }

        /// <summary>
        /// Состояние - тип изменения
        /// </summary>
        public ViewFlags Flags
        {
            get { return _state; }
            set
            {
                _state = value;
                RaisePropertyChanged("Flags");
            }
        }

        public SyncRow()
        {
        }
    }
}
