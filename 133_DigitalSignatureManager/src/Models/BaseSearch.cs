/*
 * Base for searchable models. IsRelevant starts true, and every set raises PropertyChanged, even
 * when the value is unchanged.
 */
using DigitalSignatureManager.ViewModels;

namespace DigitalSignatureManager.Models
{
    public abstract class BaseSearch : BaseNotifyPropertyChanged
    {
        public bool IsRelevant 
        {
            get
            {
                return isRelevant;
            }

            set 
            { 
                isRelevant = value;
                OnPropertyChanged(nameof(IsRelevant));
            } 
        }

        private bool isRelevant = true;
    }
}
