/*
 * Column format step for the Massa import. PredefinedIns casts the wizard's import settings to
 * ImportSettingsMassa and returns the parser set that GetPredefined picks for its TypeMassa.
 */
using System.Windows.Forms;

using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.Import;
using GALRIRIX.Economic.Objects.UInterface;
namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class Step_FormatForColumns : Step_FormatForColumnsBase
    {
        public override PredefinedBase PredefinedIns
        {
            get
            {
                ImportSettingsMassa set = StepAssembly.ImportSettings as ImportSettingsMassa;
                return PredefinedMassa.GetPredefined(set.TypeMassa);
            }
        }
        public Step_FormatForColumns() { }



    }
}
