/*
 * Builds the subject import wizard either from a full step assembly over the settings or around an
 * already created importer. CreateImportWizard returns whichever wizard the constructor stored.
 */
using S_AMain = OBVEVO.Common.CS;

using GALRIRIX.Economic.Import;

using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class WizardForm : WizardFormBase
	{
		public WizardForm(ImportSettings import_settings) : base(import_settings, false)
		{
			StepAssembly sa = new StepAssembly(ImportSettings);
			sa.SetHome(ImportSettings);
			imp_wizard = sa;

			SubjectUtil.isFullAddressed = true;

			Init();
		}


		public WizardForm(ImportSettings import_settings, AbstractImporterBase process) : base(import_settings, false)
		{
			imp_wizard = new StepAssembly_ExternalProcess(process, null, (IESHome)import_settings.Home, (Smart.LengthFieldsChecker)import_settings.Checker);

			Init();
		}

		/// <summary>
		/// Field initializers run before the base constructor, so this null does not overwrite the
		/// value the constructors assign.
		/// </summary>
		protected S_AMain.UI.Dialogs.WizardBase imp_wizard = null;

		protected override S_AMain.UI.Dialogs.WizardBase CreateImportWizard()
		{
			return imp_wizard;
		}
	}
}
