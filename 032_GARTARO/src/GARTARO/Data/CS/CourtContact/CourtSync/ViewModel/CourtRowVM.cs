/*
 * Bindable row for one court in the sync preview. Each setter stores the value and raises
 * PropertyChanged with the property's name so bound cells refresh. SyncCourtVM sets Id to
 * Guid.Empty for courts that are to be added.
 */
using GARTARO.Data.CS.CourtContact.CourtSync.Common;

namespace GARTARO.Data.CS.CourtContact.CourtSync.ViewModel
{
    public class CourtRowVM : BaseNotifyPropertyChanged, IInfoLine
    {
        private object _id;
        private string _name;
        private Changes _changes;

        public object Id
        {
            get { return _id; }
            set
            {
                _id = value;
                OnPropertyChanged("Id");
            }
        }

        public string Name
        {
            get { return _name; }
            set
            {
                _name = value;
                OnPropertyChanged("Name");
            }
        }

        public Changes Changes
        {
            get { return _changes; }
            set { _changes = value; OnPropertyChanged("Changes"); }
        }
    }
}
