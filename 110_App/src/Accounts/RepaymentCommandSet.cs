/*
 * Wraps two actions as commands for a form: save refreshes the debtor profile given to the
 * constructor, and cancel closes the Windows Forms form. Each command is created on first request
 * and cached in its field, so later calls return the same instance.
 */
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel;

namespace Accounts
{
    public class RepaymentCommandSet
    {
        private readonly global::App.Audit.IDebtorProfile profile;
        private readonly System.Windows.Forms.Form form;

        private System.Windows.Input.ICommand saveCommand;
        private System.Windows.Input.ICommand cancelCommand;

        public RepaymentCommandSet(global::App.Audit.IDebtorProfile profile, System.Windows.Forms.Form form)
        {
            this.profile = profile;
            this.form = form;
        }

        public System.Windows.Input.ICommand GetSaveCommand()
        {
            return saveCommand
                ?? (saveCommand = new global::App.Audit.RelayCommand(Save));
        }

        public System.Windows.Input.ICommand GetCancelCommand()
        {
            return cancelCommand
                ?? (cancelCommand = new global::App.Audit.RelayCommand(Close));
        }

        /// <summary>
        /// Only refreshes the profile; closing the form is left to the cancel command.
        /// </summary>
        private void Save()
        {
            profile.Refresh();
        }

        private void Close()
        {
            form.Close();
        }
    }
}
