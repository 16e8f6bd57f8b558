/*
 * Wizard form for the Massa import. The constructor copies TypeMassa from Massa import settings
 * into the static ColumnFormat.TypeMassa before Init. CreateImportWizard builds a StepAssembly
 * with its home set.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class WizardForm : WizardFormBase
    {
        public WizardForm(ImportSettings import_settings)
            : base(import_settings, false)
        {
            ImportSettingsMassa s = import_settings as ImportSettingsMassa;
            if (s != null) ColumnFormat.TypeMassa = s.TypeMassa;

            Init();
        }

        protected override OBVEVO.Common.CS.UI.Dialogs.WizardBase CreateImportWizard()
        {
            StepAssembly sa = new StepAssembly(ImportSettings);
            sa.SetHome(ImportSettings);
            return sa;
        }


    }
}
