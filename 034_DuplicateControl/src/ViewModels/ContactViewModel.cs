using SELRERA.Entity.Entities;

namespace DuplicateControl.ViewModels
{
    /// <summary>
    /// One found contact in the result and merge lists.
    /// </summary>
    public abstract class ContactViewModel : BaseViewModel
    {
        private ContactModel contact;
        private bool isEnabled = true;
        private bool isMain;

        protected ContactViewModel(ContactModel contact)
        {
            this.contact = contact;
        }

        public ContactModel Contact { get => contact; set => Set(ref contact, value); }

        /// <summary>Taken into the merge.</summary>
        public bool IsEnabled { get => isEnabled; set => Set(ref isEnabled, value); }

        /// <summary>The record that stays after the merge.</summary>
        public bool IsMain { get => isMain; set => Set(ref isMain, value); }
    }

    public class LegalViewModel : ContactViewModel
    {
        public LegalViewModel(ContactModel contact) : base(contact) { }
    }

    public class IndividualViewModel : ContactViewModel
    {
        public IndividualViewModel(ContactModel contact) : base(contact) { }
    }
}
