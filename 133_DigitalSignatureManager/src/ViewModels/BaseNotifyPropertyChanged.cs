/*
 * Implements INotifyPropertyChanged. The handler is copied into a local before it is invoked, so
 * an unsubscribe in between cannot cause a null call.
 */
using System.ComponentModel;

namespace DigitalSignatureManager.ViewModels
{
    public abstract class BaseNotifyPropertyChanged : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            var propertyChanged = PropertyChanged;
            propertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
