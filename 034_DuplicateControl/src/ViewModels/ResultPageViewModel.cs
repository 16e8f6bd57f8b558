using System.Collections.ObjectModel;

namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// Result page: the contacts found for the term and those excluded from the merge.
    /// </summary>
    public class ResultPageViewModel : BaseViewModel
    {
        private string term;
        private string lastTerm;
        private ObservableCollection<ContactViewModel> contacts = new ObservableCollection<ContactViewModel>();

        public static ResultPageViewModel ViewModel { get; } = new ResultPageViewModel();

        public string Term { get => term; set => Set(ref term, value); }

        public string LastTerm { get => lastTerm; set => Set(ref lastTerm, value); }

        public ObservableCollection<ContactViewModel> Contacts { get => contacts; set => Set(ref contacts, value); }

        public ObservableCollection<ContactViewModel> ExcludedContacts { get; } = new ObservableCollection<ContactViewModel>();
    }
}
