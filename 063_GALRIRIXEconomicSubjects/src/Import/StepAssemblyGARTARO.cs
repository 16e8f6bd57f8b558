/*
 * A subject import wizard variant that starts with a fixed set of five options and uses the
 * GARTARO column-format step. All other behaviour is inherited from StepAssembly.
 */
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Importers;
using GALRIRIX.Economic.Subjects.Smart;
using GALRIRIX.Economic.Subjects.UI;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class StepAssemblyGARTARO : StepAssembly
    {
        private Settings m_Settings;
        protected override SettingsBase Settings
        {
            get
            {
                if (m_Settings == null)
                    m_Settings = CreateSettings();
                return m_Settings;
            }
            set { m_Settings = value as Settings; }
        }

        public StepAssemblyGARTARO()
            : base()
        {
        }

        public StepAssemblyGARTARO(ImportSettings import_settings)
            : base(import_settings)
        {
        }

        /// <summary>
        /// Builds new settings and replaces their option list with exactly these five options, in
        /// this order. The as-cast yields null if options is not an Options instance, and the first
        /// option read would then fail.
        /// </summary>
        protected Settings CreateSettings()
        {
            var p              = new Settings();
            var opt            = p.options as Options;
            p.options.ListOptions = new Option[] { 
                opt.OptDoNotCheckDuplicates,
                opt.OptVerboseOutput,
                opt.OptDoNotNoteImportSource,
                opt.OptWriteAbsolutePathForFile,
                opt.OptUpdateContragents };

            return p;
        }

        protected override Step_FormatForColumnsBase Create_Step_FormatForColumns()
        {
            return new Step_FormatForColumnsGARTARO();
        }

    }
}
