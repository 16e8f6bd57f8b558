/*
 * Import wizard form for Massa. The constructor copies the Massa type from ImportSettingsMassa
 * into the static ColumnFormat.TypeMassa, so preview rows build items of that type.
 */
using System.Windows.Forms;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class WizardForm : WizardFormBase 
    {
        public WizardForm(ImportSettings import_settings)
            : base(import_settings, false)
        {
            var ism = import_settings as ImportSettingsMassa;
            if (ism != null)
            {
                ColumnFormat.TypeMassa = ism.TypeMassa;
            }
            // Init runs only after TypeMassa has been set.
            Init();
        }
        protected override WizardBase CreateImportWizard()
        {
            var assembly = new StepAssembly(ImportSettings);
            // SetHome is called right after construction, because the assembly's home is built
            // from these settings.
            assembly.SetHome(ImportSettings);
            return assembly;
        }
    }
}
