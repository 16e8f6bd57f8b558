/*
 * Hosts an import wizard control in a form and leaves the choice of wizard to subclasses through
 * CreateImportWizard. Init creates the wizard, sets its fonts and layout and sizes the form from
 * it. Load then rewires the help button, and closing the form disposes the wizard. The wizard is
 * expected to be a StepAssemblyBase, whose import results and conflict resolver this form exposes.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using OBVEVO.Common.CS.UI.Dialogs;

namespace GALRIRIX.Economic.Import
{
	public abstract class WizardFormBase :
		Form
	{
		protected WizardBase ucImportWizard = null;

		public ImportSettings	ImportSettings;
		
		public System.Collections.IList ContragentsAddedAndMerged
		{
			get { return ( ucImportWizard as StepAssemblyBase ).ImportResults; }
		}

		private System.ComponentModel.IContainer components = null;

		public WizardFormBase( ImportSettings import_settings ):this(import_settings, true)
		{
		}

		/// <summary>
		/// With is_init false the form is left empty, and the caller must call Init before showing
		/// it or using ContragentsAddedAndMerged or m_ConflictResolver.
		/// </summary>
		public WizardFormBase( ImportSettings import_settings, bool is_init)
		{
			ImportSettings = import_settings;
			if (is_init) Init();
		}

        public IResolver m_ConflictResolver
        {
            set { ( ucImportWizard as StepAssemblyBase ).ConflictResolver = value; }
        }

		public void Init()
		{
            // The wizard must exist before SetFonts and InitializeImportWizard run, because both
            // reach into its buttons and labels.
            ucImportWizard = CreateImportWizard();

			Step_FileName.SourceFile = ImportSettings.SourceFile;

			global::Xceed.Grid.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX";

			SetFonts();
			InitializeComponent();
			InitializeImportWizard( ucImportWizard );
			Load += new EventHandler( WizardForm_Load );
		}

		void WizardForm_Load( object sender, EventArgs e )
		{
			AttacheHandlersButton();
		}

		void SetFonts()
		{
			ucImportWizard.m_ButtonCancel.Font = new Font( "Times New Roman", 10.0F );
			ucImportWizard.m_ButtonHelp.Font = new Font( "Times New Roman", 10.0F );
			ucImportWizard.m_ButtonNext.Font = new Font( "Times New Roman", 10.0F );
			ucImportWizard.m_ButtonBack.Font = new Font( "Times New Roman", 10.0F );
            ucImportWizard.m_ButtonBack.Text = string.Format("{0} Назад", '←'.ToString());
			ucImportWizard.m_ButtonHelp.Visible = ImportSettings.IsButtonHelpVisible;
		}

		/// <summary>
		/// Runs on Load, after the wizard is built. It replaces whatever Click handlers the help
		/// button has by then with one that starts CmdButtonHelp; with no command set, the help
		/// button keeps its own handlers.
		/// </summary>
		void AttacheHandlersButton()
		{
			if(ImportSettings!=null && !string.IsNullOrEmpty(ImportSettings.CmdButtonHelp))
			{
				RemoveAllEventClick( ucImportWizard.m_ButtonHelp );
				ucImportWizard.m_ButtonHelp.Click += new EventHandler( ButtonHelp_Click );
			}
		}

		void ButtonHelp_Click( object sender, EventArgs e )
		{
			System.Diagnostics.Process.Start(ImportSettings.CmdButtonHelp);
		}

		/// <summary>
		/// Reads the private static key Control.EventClick and the control's protected Events list
		/// by reflection, then removes the delegate stored under that key, which holds every Click
		/// subscriber at once.
		/// </summary>
		protected void RemoveAllEventClick( Control control )
		{
			System.Reflection.FieldInfo f1 = typeof( Control ).GetField("EventClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static );
			object obj = f1.GetValue( control );

			System.Reflection.PropertyInfo pi = control.GetType().GetProperty("Events", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
			EventHandlerList list = (EventHandlerList)pi.GetValue( control, null );
			list.RemoveHandler( obj, list[ obj ] );
		}

		void InitializeImportWizard( WizardBase wizard )
		{
			((Control)this.ucImportWizard).Dock = System.Windows.Forms.DockStyle.Fill;
			((Control)this.ucImportWizard).Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)( 204 ) ) );
			((Control)this.ucImportWizard).Name = "ucImportWizard";
			((Control)this.ucImportWizard).Size = new System.Drawing.Size( 750, 650 );
			((Control)this.ucImportWizard).TabIndex = 0;

			// The size the wizard calculates becomes both the form's starting size and its minimum
			// size.
			MinimumSize = this.Size = ( wizard as StepAssemblyBase ).CalculateMaxSize();

			this.Controls.Add( wizard );

			// Nudges the help button right by 8 pixels, the navigation buttons left by 16 and the
			// step headings left by 13 from their positions in the wizard.
			int shift_x_help_btn = 8;
			int shift_x_navigation_btns = -16;
			SetShiftX( wizard.m_ButtonHelp, shift_x_help_btn );
			SetShiftX( wizard.m_ButtonNext, shift_x_navigation_btns );
			SetShiftX( wizard.m_ButtonBack, shift_x_navigation_btns );
			SetShiftX( wizard.m_ButtonCancel, shift_x_navigation_btns);
			int shift_x_header = -13;
			SetShiftX( wizard.m_StepDescription, shift_x_header );
			SetShiftX( wizard.m_StepSubDescription, shift_x_header );
			Text = ImportSettings.TitleWizard;
			Closed += new EventHandler( Wizard_Closed );
		}

		void SetShiftX( Control c, int x )
		{
			c.Location = new Point( c.Location.X + x, c.Location.Y );
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// WizardForm
			// 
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

		private void Wizard_Closed(object sender, EventArgs e)
		{
			if(ucImportWizard != null)
				ucImportWizard.Dispose();
		}
		protected abstract WizardBase CreateImportWizard();
	}
}
