/*
 * The import form for the GARTARO variant. It builds a StepAssemblyGARTARO from the settings,
 * binds its home, sets SubjectUtil's static isFullAddressed flag for the whole process, and
 * returns that wizard from CreateImportWizard.
 */
using OBVEVO.Common.CS.UI.Dialogs;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Smart;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class WizardFormGARTARO : WizardFormBase
    {

        WizardBase m_Wizard;

        public WizardFormGARTARO(ImportSettings import_settings)
            : base(import_settings, false)
        {
            // m_Wizard is assigned before Init runs because CreateImportWizard returns this field.
            StepAssemblyGARTARO a = new StepAssemblyGARTARO(ImportSettings);
            a.SetHome(ImportSettings);
            m_Wizard = a;
            SubjectUtil.isFullAddressed = true;            
            Init();                                    
        }

        protected override WizardBase CreateImportWizard()
        {
            return m_Wizard;
        }

    }


}
