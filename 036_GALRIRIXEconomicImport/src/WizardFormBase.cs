/*
 * Base form that hosts an import wizard control built by the subclass. Init creates the wizard and
 * then sizes and lays it out, restyles its buttons, and wires the Load and Closed handlers. On
 * Load, the help button's click handlers may be replaced with one that runs a configured command.
 * Several members cast the wizard to StepAssemblyBase, so CreateImportWizard must return that
 * type.
 */
#region Using

using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using OBVEVO.Common.CS.UI.Dialogs;

#endregion

namespace GALRIRIX.Economic.Import
{
	public abstract class WizardFormBase : Form
    {
        /// <summary>
        /// Stays null until Init runs; all wizard-dependent members and handlers need Init to have
        /// been called first.
        /// </summary>
        protected WizardBase ucImportWizard = null;
        public ImportSettings ImportSettings;

        #region Declares

        protected abstract WizardBase CreateImportWizard();

        #region Properties

        /// <summary>
        /// The wizard must be a StepAssemblyBase; otherwise the cast gives null and the property
        /// read throws.
        /// </summary>
        public IList ContragentsAddedAndMerged
        {
            get { return (this.ucImportWizard as StepAssemblyBase).ImportResults; }
        }

        #endregion

        #region Constructors

        public WizardFormBase(ImportSettings import_settings)
            : this(import_settings, true) { }
        /// <summary>
        /// Passing false skips Init, so the caller must call Init itself before the wizard or its
        /// buttons are used.
        /// </summary>
        public WizardFormBase(ImportSettings import_settings, bool is_init)
        {
            this.ImportSettings = import_settings;
            if(is_init) Init();
        }

        #endregion

        /// <summary>
        /// Устанавливает конфликтрезолвер, которому будут передаваться подбираемые кандидаты
        /// </summary>
        public IResolver m_ConflictResolver
        {
            set { (this.ucImportWizard as StepAssemblyBase).ConflictResolver = value; }
        }

        #region Methods

        /// <summary>
        /// The wizard is created first because the button styling and layout steps that follow all
        /// reach into its controls.
        /// </summary>
        public void Init()
        {
            	ucImportWizard = this.CreateImportWizard();
            Step_FileName.SourceFile = this.ImportSettings.SourceFile;

            global::Xceed.Grid.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX";
            InitializeComponent();

            // Sets fonts, the Back text, and help visibility from
            // ImportSettings.IsButtonHelpVisible.
            AddActionsForDefaultButton();

            Init_WizardForm(ucImportWizard);

            // Help button wiring waits for Load, so it replaces any Click handlers attached during
            // construction.
            this.Load += new System.EventHandler(OnEvent_Load);
        }
        private void OnEvent_Load(object sender, EventArgs e)
        {
            UpdateActionHelpButton();
        }

        private void AddActionsForDefaultButton()
        {
            ucImportWizard.m_ButtonCancel.Font = new Font("Times New Roman", 10);
            ucImportWizard.m_ButtonHelp.Font = new Font("Times New Roman", 10);
            ucImportWizard.m_ButtonNext.Font = new Font("Times New Roman", 10);
            ucImportWizard.m_ButtonBack.Font = new Font("Times New Roman", 10);
            ucImportWizard.m_ButtonBack.Text = string.Format("{0} {1}", '←'.ToString(), "Назад");
            ucImportWizard.m_ButtonHelp.Visible = ImportSettings.IsButtonHelpVisible;
        }
        private void UpdateActionHelpButton()
        {
            // Click handlers are replaced only when a help command is configured; otherwise the
            // wizard's own help handling stays.
            if (ImportSettings != null && !string.IsNullOrEmpty(ImportSettings.CmdButtonHelp))
            {
                RemoveAllEventClick(ucImportWizard.m_ButtonHelp);
                ucImportWizard.m_ButtonHelp.Click += new EventHandler(OnEvent_HelpClick);
            }
        }
        private void OnEvent_HelpClick(object sender, EventArgs e)
        {
            System.Diagnostics.Process.Start(this.ImportSettings.CmdButtonHelp);
        }
        /// <summary>
        /// Clears every Click handler on the control. It reads Control's non-public static
        /// EventClick key and its non-public Events list through reflection, then removes the
        /// delegate stored under that key.
        /// </summary>
        protected void RemoveAllEventClick(Control control)
        {
            object obj = typeof(Control).GetField("EventClick", System.Reflection.BindingFlags.NonPublic
                | System.Reflection.BindingFlags.Static).GetValue(control);

            EventHandlerList events = (EventHandlerList)control.GetType().GetProperty("Events",
                System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(control, null);

            events.RemoveHandler(obj, events[obj]); 
        }

        private void Init_WizardForm(WizardBase ucImportWizard)
        {
            // 
            // ucImportWizard
            // 
            this.ucImportWizard.Dock = DockStyle.Fill;
            this.ucImportWizard.Font = new Font("Microsoft Sans Serif", (float)8.25, FontStyle.Regular, GraphicsUnit.Point, ((byte)(204)));
            this.ucImportWizard.Name = "ucImportWizard";
            this.ucImportWizard.Size = new Size(750, 650);
            this.ucImportWizard.TabIndex = 0;

            // The form's size and minimum size both come from the wizard's computed maximum size,
            // so the user cannot shrink the form below it.
            this.MinimumSize = this.Size = (ucImportWizard as StepAssemblyBase).CalculateMaxSize();
            this.Controls.Add(ucImportWizard);
            
            // Help moves right by 8 pixels, while Next, Back and Cancel move left by 8 + 8 = 16.
            int pixels = 8;
            int delta_x = (-1) * pixels - 8;
            SetNewPositionControl(ucImportWizard.m_ButtonHelp, pixels);
            SetNewPositionControl(ucImportWizard.m_ButtonNext, delta_x);
            SetNewPositionControl(ucImportWizard.m_ButtonBack, delta_x);
            SetNewPositionControl(ucImportWizard.m_ButtonCancel, delta_x);

            // The step description labels move left by 8 + 5 = 13 pixels.
            int delta = (-1) * pixels - 5;
            SetNewPositionControl(ucImportWizard.m_StepDescription, delta);
            SetNewPositionControl(ucImportWizard.m_StepSubDescription, delta);

            this.Text = ImportSettings.TitleWizard;
            // Closing the form disposes the hosted wizard.
            this.Closed += new EventHandler(OnEvent_WizardForm_Closed);
        }
        private void SetNewPositionControl(Control control, int pixels)
        {
            control.Location = new Point(control.Location.X + pixels, control.Location.Y);
        }

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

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

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // WizardForm
            // 
            this.SuspendLayout();
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(750, 650);
            this.Name = "WizardForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Мастер импорта данных";
            this.ResumeLayout(false);

        }
        #endregion

        #endregion

        private void OnEvent_WizardForm_Closed(object sender, EventArgs e)
        {
            if(ucImportWizard != null)
                ucImportWizard.Dispose();
        }

        #endregion
    }
}
