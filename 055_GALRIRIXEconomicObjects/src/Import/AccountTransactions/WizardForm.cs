/*
 * Builds the account-transaction import wizard from this form's ImportSettings. It calls SetHome
 * first, so the wizard already holds its wrapped home when it is returned.
 */
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions
{
    public class WizardForm : WizardFormBase
    {
        public WizardForm(ImportSettings import_settings) : base(import_settings) { }

        protected override WizardBase CreateImportWizard()
        {
            var wizard = new StepAssembly(ImportSettings);
            wizard.SetHome(ImportSettings);
            return wizard;
        }
    }
}
