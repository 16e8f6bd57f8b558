/*
 * Supplies a PropertyChanged event and a helper that raises it for a named property, doing nothing
 * when no handler is attached.
 */
using System.ComponentModel;

namespace GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common
{
    public abstract class BaseNotifyPropertyChanged : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Called with no argument, the name is empty, which INotifyPropertyChanged listeners treat
        /// as "all properties changed".
        /// </summary>
        protected void OnPropertyChanged(string propertyName = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged.Invoke(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
