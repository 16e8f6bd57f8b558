/*
 * Base for view models: raises PropertyChanged with the given name, where the default empty string
 * refreshes all bindings.
 */
using System.ComponentModel;

namespace Accounts
{
    public abstract class ViewModelBase : INotifyPropertyChanged
    {
        #region INotifyPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged;
        protected void RaisePropertyChanged(string property = "")
        {
            // Copying the handler first keeps a concurrent unsubscribe from nulling it mid-call.
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(property));
        }
        #endregion
    }
}
