using System.Collections.ObjectModel;
using System.Linq;
using SELRERA.Entity.Entities;

namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// Merge page: the records to merge and the resulting record, which starts as a copy of the
    /// main record and takes the values the user picks from the others.
    /// </summary>
    public class MergePageViewModel : BaseViewModel
    {
        private ObservableCollection<ContactViewModel> contacts = new ObservableCollection<ContactViewModel>();
        private ContactViewModel resultModel;

        public static MergePageViewModel ViewModel { get; } = new MergePageViewModel();

        public ObservableCollection<ContactViewModel> Contacts
        {
            get => contacts;
            set
            {
                Set(ref contacts, value);
                var main = value.FirstOrDefault(c => c.IsMain);
                var copy = main == null ? null : (ContactModel)main.Contact.Clone();
                ResultModel = main == null ? null
                    : main is LegalViewModel ? new LegalViewModel(copy) { IsMain = true } : (ContactViewModel)new IndividualViewModel(copy) { IsMain = true };
            }
        }

        public ContactViewModel ResultModel { get => resultModel; set => Set(ref resultModel, value); }
    }
}
