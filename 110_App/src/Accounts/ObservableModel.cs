/*
 * Base for bindable models: setters call RaisePropertyChanged so bound views re-read the value,
 * and the default empty name means all properties changed.
 */
using System.ComponentModel;

namespace Accounts
{
    public abstract class ObservableModel : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
