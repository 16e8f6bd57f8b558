/*
 * Hosts the account-transaction import wizard in the shared wizard form, building a StepAssembly
 * from the form's import settings.
 */
using OBVEVO.Common.CS.UI.Dialogs;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Import;
using GALRIRIX.Economic.Objects.Import.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Import.AccountTransactions {
	public class WizardForm : GALRIRIX.Economic.Import.WizardFormBase {
		public WizardForm(ImportSettings import_settings)
			: base(import_settings) {
		}

		override protected WizardBase CreateImportWizard() {
			StepAssembly import_wizard = new StepAssembly(ImportSettings);
			// Sets OrigHome and its Smart.Home wrapper before the wizard is returned.
			import_wizard.SetHome(ImportSettings);

			return import_wizard;
		} //	CreateImportWizard
	} //	WizardForm
} //	GALRIRIX.Economic.Objects.Import.AccountTransactions
