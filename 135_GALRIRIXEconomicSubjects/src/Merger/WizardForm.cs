/*
 * A dialog hosts the import wizard control and sizes itself to it. The first constructor builds a
 * wizard with a source page. The second takes a ready importer and uses the source-less wizard, so
 * SetHome and SetProcess run before layout. Layout anchors the control, sizes the form from
 * CalculateMaxSize and shifts the wizard's buttons and step labels sideways.
 */
using System.Windows.Forms;
using System.ComponentModel;
using System.Xml.XPath;
using log4net;

using GALRIRIX.Economic.Subjects.Smart;
using GALRIRIX.Economic.Subjects.Mock;

using GALRIRIX.Economic.Import;
using GALRIRIX.Merger;

using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class WizardForm : System.Windows.Forms.Form
    {


        private ImportWizardUC ImportObjectsWizard;

        private System.ComponentModel.Container components = null;

        /// <summary>
        /// SetHome runs after the form's own InitializeComponent but before layout. The checkbox it
        /// updates already exists, because the wizard control builds it in its constructor.
        /// </summary>
        public WizardForm(IESHome Home, Smart.LengthFieldsChecker checker)
        {
            ImportObjectsWizard = new ImportWizardUC();
            InitializeComponent();
            ImportObjectsWizard.SetHome(Home, checker);
            InitilaizeComponent();
        }
        public WizardForm(IESHome Home, AbstractImporterBase process, Smart.LengthFieldsChecker checker)
        {
            ImportObjectsWizard = ImportWizardUC.CreateWithoutChoosingSource();
            ImportObjectsWizard.SetHome(Home, checker);
            ImportObjectsWizard.SetProcess(process);
            InitializeComponent();
            InitilaizeComponent();
        }

        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WizardForm));
            // 
            // WizardOfImportContragetns
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(542, 366);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "WizardForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.Text = "Импорт контрагентов";
        }
        /// <summary>
        /// Moves the control horizontally by size pixels and leaves its size alone. A negative
        /// value shifts it left: X 400 with -16 becomes 384.
        /// </summary>
        private void AdjustButtonSize(Control control, int size)
        {
            control.Location = new System.Drawing.Point(control.Location.X + size, control.Location.Y);
        }
        private void InitilaizeComponent()
        {
            // 
            // ucImportContragentsWizard
            // 
            ImportObjectsWizard.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            ImportObjectsWizard.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            ImportObjectsWizard.Location = new System.Drawing.Point(0, 0);
            ImportObjectsWizard.Name = "ucImportWizard";
            ImportObjectsWizard.Size = new System.Drawing.Size(528, 440);
            ImportObjectsWizard.TabIndex = 0;
            // The size is taken from the wizard before and again after the control is added. The
            // second value also becomes the minimum size, so the form cannot shrink below the
            // largest page plus its margins.
            Size = ImportObjectsWizard.CalculateMaxSize();
            Controls.Add(ImportObjectsWizard);
            MinimumSize = Size = ImportObjectsWizard.CalculateMaxSize();
            // Help moves right by 8; Next, Back and Cancel move left by 16; the two step labels
            // move left by 9.
            int buttonSize = 8;
            int forwardButtonSize = -16;
            AdjustButtonSize(ImportObjectsWizard.m_ButtonHelp, buttonSize);
            AdjustButtonSize(ImportObjectsWizard.m_ButtonNext, forwardButtonSize);
            AdjustButtonSize(ImportObjectsWizard.m_ButtonBack, forwardButtonSize);
            AdjustButtonSize(ImportObjectsWizard.m_ButtonCancel, forwardButtonSize);

            int forwardStepSize = -9;
            AdjustButtonSize(ImportObjectsWizard.m_StepDescription, forwardStepSize);
            AdjustButtonSize(ImportObjectsWizard.m_StepSubDescription, forwardStepSize);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
    }
}
