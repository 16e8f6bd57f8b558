/*
 * Column-format step for Massa import. It picks its parser table from the Massa type in the
 * wizard's ImportSettingsMassa.
 */
using System.Windows.Forms;
using OBVEVO.Common.CS.UI;
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class Step_FormatForColumns :Step_FormatForColumnsBase
    {
        public override PredefinedBase PredefinedIns
        {
            get {
                // Because of the as cast, the assembly's ImportSettings must be an
                // ImportSettingsMassa here.
                return PredefinedMassa.GetPredefined((StepAssembly.ImportSettings as ImportSettingsMassa).TypeMassa);
            }
        }
    }
}
