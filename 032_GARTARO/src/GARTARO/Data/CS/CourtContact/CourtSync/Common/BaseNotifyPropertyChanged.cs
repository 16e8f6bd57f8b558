/*
 * Base class that raises INotifyPropertyChanged for derived view models. OnPropertyChanged does
 * nothing while no handler is subscribed.
 */
using System.ComponentModel;

namespace GARTARO.Data.CS.CourtContact.CourtSync.Common
{
    public abstract class BaseNotifyPropertyChanged : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        protected void OnPropertyChanged(string propertyName = "")
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
