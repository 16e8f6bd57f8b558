using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using OBVEVO.Common.CS.Sys;

namespace OBVEVO.Common.CS.UI.Dialogs
{
	/// <summary>
	/// The base class for the Wizard UC.
	/// </summary>
	public class WizardBase : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Indexes into this array are the step numbers passed to GetNextStep, GetPreviousStep and
		/// ValidateTransition; it is set only by ConfigureWizard.
		/// </summary>
		private WizardStep[] steps; // the steps which will be followed.
		/// <summary>
		/// Holds the indexes of steps already left by Next, so Back returns along the path actually
		/// taken even when GetNextStep skips steps.
		/// </summary>
		private Stack prevSteps = new Stack(10); // the previous steps
		/// <summary>
		/// Stays -1 until StartWizard runs; with the default GetNextStep the first step shown is
		/// then -1 + 1 = 0.
		/// </summary>
		private int currentStep = -1; // the current step.

		// UI elements
		public System.Windows.Forms.Label m_StepDescription;
		public System.Windows.Forms.Label m_StepSubDescription;
		public System.Windows.Forms.Button m_ButtonNext;
		public System.Windows.Forms.Button m_ButtonBack;
		public System.Windows.Forms.Button m_ButtonCancel;
		public System.Windows.Forms.Button m_ButtonHelp;

		protected ValidationContext m_Validator;

		/// <summary>
		/// The default button of the wizard. Used by form when wizard is run as dialog
		/// </summary>
		public System.Windows.Forms.Button AcceptButton
		{
			get {return m_ButtonNext;}
		}

		/// <summary>
		/// The cancel button of the wizard. Used by form when wizard is run as dialog
		/// </summary>
		public System.Windows.Forms.Button CancelButton
		{
			get {return m_ButtonCancel;}
		}

		/// <summary>
		/// Gets the current step.
		/// </summary>
		protected WizardStep CurrentStep
		{
			get
			{
				// Before StartWizard there is no current step, so null is returned instead of
				// indexing with -1.
				if(currentStep!=-1)
					return steps[currentStep];
				return null;
			}
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="WizardBase"/> class.
		/// </summary>
		protected WizardBase()
		{
			m_Validator = new ValidationContext( );
		}

		protected virtual void Save( )
		{
		}

		protected virtual void StartEdit( )
		{
		}

		/// <summary>
		/// Sets the form title.
		/// </summary>
		protected string FormTitle
		{
			set
			{
				// Requires the control to be hosted on a form already; ParentForm is null before
				// that.
				ParentForm.Text = value;
			}
		}

		/// <summary>
		/// Starts the changes.
		/// </summary>
		protected virtual void StartChanges()
		{
			StartEdit();
		}

		/// <summary>
		/// Commits the changes.
		/// </summary>
		/// <returns></returns>
		protected virtual bool CommitChanges()
		{
			return true;		
		}


		/// <summary>
		/// The handlers are hooked here rather than in ConfigureWizard, so the buttons must exist
		/// by load time; Cancel needs no handler because its DialogResult closes the form.
		/// </summary>
		protected override void OnLoad( EventArgs e )
		{
			base.OnLoad(e);
			if(m_ButtonNext!=null)
				m_ButtonNext.Click +=new EventHandler(buttonNext_Click);
			if(m_ButtonBack!=null)
				m_ButtonBack.Click +=new EventHandler(buttonBack_Click);
			if(m_ButtonHelp!=null)
				m_ButtonHelp.Click +=new EventHandler(buttonHelp_Click);

		}

		/// <summary>
		/// Only an index at or past the end is rejected here; a negative index fails on the array
		/// access instead.
		/// </summary>
		private void GoToStep(int index)
		{
			//Get the step and show it.
			if(index>=steps.GetLength(0))
				throw new IndexOutOfRangeException("No step with index "+index.ToString()+" found");
			currentStep = index;
			// Every panel is hidden and disabled first so that exactly one step is visible and
			// takes input.
			foreach(WizardStep ws in steps)
			{
				ws.Panel.Visible = false;
				ws.Panel.Enabled = false;
			}
			WizardStep step=steps[index];
			m_StepDescription.Text = step.Title;
			m_StepSubDescription.Text = step.SubTitle;
			// Back is enabled only when there is a recorded step to return to, so the first step
			// shown never offers it.
			m_ButtonBack.Enabled = prevSteps.Count>0 && step.CanGoBack;
			m_ButtonNext.Text = step.NextCommand;
			step.Panel.Visible = true;
			step.Panel.Enabled=true;
			// CanGoBack drives the Cancel button's visibility and also gates the Back button.
			m_ButtonCancel.Visible = step.CanGoBack;
			step.Focus();
			// Runs after the new panel is visible, so validation sees the fields of the step now
			// shown.
			ValidateControls();
		}

		private void buttonHelp_Click(object sender,EventArgs e)
		{
			HelpSystem.ShowHelp(this,HelpNavigator.TableOfContents);
		}

		private void buttonBack_Click(object sender,EventArgs e)
		{
			int prev = GetPreviousStep(currentStep);
			// GetPreviousStep returns the same index when the stack is empty, and then nothing
			// changes.
			if(prev!=currentStep)
			{
				m_ButtonNext.Enabled = true;
				GoToStep(prev);
			}
		}

		/// <summary>
		/// Gets the index of the previous step.
		/// </summary>
		/// <param name="currentStep">The current step.</param>
		/// <returns></returns>
		protected virtual int GetPreviousStep(int currentStep)
		{
			//If no previous steps, stay on the current one.
			if(prevSteps.Count<1)
				return currentStep;
			else
				return (int)prevSteps.Pop();
		}
		
		private void buttonNext_Click(object sender,EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			// The result is set to OK before validation when the last step is current; with 3
			// steps that is index 2, since 2 == 3 - 1.
			ParentForm.DialogResult = (currentStep == steps.GetLength(0) - 1 ? DialogResult.OK : DialogResult.None);

			try
			{
				int nextStep = GetNextStep(currentStep);
				if (!ValidateTransition(currentStep, nextStep))
				{
					// The result is reset so a failed validation on the last step does not close
					// the dialog as OK.
					ParentForm.DialogResult = DialogResult.None;
					return;
				}

				if (ParentForm.DialogResult == DialogResult.OK)
					ParentForm.Close();
				else
				{
					// The step being left is pushed only after validation passes, so a rejected
					// transition leaves nothing on the Back stack.
					prevSteps.Push(currentStep);
					GoToStep(nextStep);
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}
		
		
		/// <summary>
		/// Gets the next step in the wizard.
		/// </summary>
		/// <param name="currentStep">The index of the current step.</param>
		/// <returns>The index of the new step to run.</returns>
		protected virtual int GetNextStep(int currentStep)
		{
			// Default linear order; an override may skip steps, and Back still follows the stack.
			return currentStep+1;
		}

		/// <summary>
		/// Validates the transition from one step to the next.
		/// </summary>
		/// <param name="currentStep">The current step.</param>
		/// <param name="nextStep">The next step.</param>
		/// <returns></returns>
		protected virtual bool ValidateTransition(int currentStep, int nextStep)
		{
			// Only the validator's overall state is checked; the step indexes are unused here but
			// available to overrides.
			if (m_Validator.Validated)
				return true;
			AlertCS.Warning(this, "Некоторые поля содержат некорректные значения.");
			return false;
		}


		
		/// <summary>
		/// Override to add your own initializations.
		/// </summary>
		protected virtual void InitializeValidation()
		{
			// Each step's panel raises VisibleChanged as GoToStep hides and shows it, so
			// Something_Changed runs on every step change.
			foreach(WizardStep step in steps)
				step.Panel.VisibleChanged += new EventHandler(Something_Changed);
		}

		/// <summary>
		/// Something that has been changed.
		/// </summary>
		protected virtual void Something_Changed(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// Validates the controls.
		/// </summary>
		protected virtual void ValidateControls()
		{
			m_Validator.StartValidation();
		}

		/// <summary>
		/// Configres the wizard.
		/// </summary>
		/// <param name="steps">The steps.</param>
		protected void ConfigureWizard(WizardStep[] steps)
		{
			// The steps must be given here before StartWizard or any navigation, since those read
			// this array.
			this.steps = steps;
			#region Designer
			m_ButtonNext = new System.Windows.Forms.Button();
			m_ButtonBack = new System.Windows.Forms.Button();
			m_ButtonCancel = new System.Windows.Forms.Button();
			m_ButtonHelp = new System.Windows.Forms.Button();
			m_StepDescription = new System.Windows.Forms.Label();
			m_StepSubDescription = new System.Windows.Forms.Label();
			System.Windows.Forms.Panel pnlBottom = new System.Windows.Forms.Panel();
			System.Windows.Forms.PictureBox pbWhiteBottom = new PictureBox();
			System.Windows.Forms.PictureBox pbGrayBottom = new PictureBox();
			System.Windows.Forms.Panel pnlTop = new System.Windows.Forms.Panel();
			System.Windows.Forms.PictureBox pbGrayTop = new PictureBox();
			System.Windows.Forms.PictureBox pbWhiteTop = new PictureBox();
			pnlBottom.SuspendLayout();
			pnlTop.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlBottom
			// 
			pnlBottom.Controls.Add(this.m_ButtonHelp);
			pnlBottom.Controls.Add(this.m_ButtonNext);
			pnlBottom.Controls.Add(this.m_ButtonBack);
			pnlBottom.Controls.Add(pbGrayBottom);
			pnlBottom.Controls.Add(this.m_ButtonCancel);
			pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			pnlBottom.Location = new System.Drawing.Point(0, 356);
			pnlBottom.Name = "pnlBottom";
			pnlBottom.Size = new System.Drawing.Size(600, 44);
			pnlBottom.TabIndex = 1;
			// 
			// btnHelp
			//
			this.m_ButtonHelp.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_ButtonHelp.Location = new System.Drawing.Point(8, 12);
			this.m_ButtonHelp.Name = "btnHelp";
			this.m_ButtonHelp.Size = new System.Drawing.Size(96, 24);
			this.m_ButtonHelp.TabIndex = 5;
			this.m_ButtonHelp.Text = "Справка";
			// 
			// btnNext
			// 
			this.m_ButtonNext.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_ButtonNext.Location = new System.Drawing.Point(394, 12);
			this.m_ButtonNext.Name = "btnNext";
			this.m_ButtonNext.Size = new System.Drawing.Size(96, 24);
			this.m_ButtonNext.TabIndex = 3;
			this.m_ButtonNext.Text = "&Далее >";
			this.m_ButtonNext.Anchor = System.Windows.Forms.AnchorStyles.Right|System.Windows.Forms.AnchorStyles.Bottom;
			// 
			// btnBack
			// 
			this.m_ButtonBack.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_ButtonBack.Location = new System.Drawing.Point(297, 12);
			this.m_ButtonBack.Name = "btnBack";
			this.m_ButtonBack.Size = new System.Drawing.Size(96, 24);
			this.m_ButtonBack.TabIndex = 2;
			this.m_ButtonBack.Text = "< &Назад";
			this.m_ButtonBack.Anchor = System.Windows.Forms.AnchorStyles.Right|System.Windows.Forms.AnchorStyles.Bottom;
			// 
			// pbWhiteBottom
			// 
			pbWhiteBottom.BackColor = System.Drawing.SystemColors.ControlLightLight;
			pbWhiteBottom.Dock = System.Windows.Forms.DockStyle.Top;
			pbWhiteBottom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			pbWhiteBottom.Location = new System.Drawing.Point(0, 1);
			pbWhiteBottom.Name = "pbWhiteBottom";
			pbWhiteBottom.Size = new System.Drawing.Size(600, 1);
			pbWhiteBottom.TabIndex = 1;
			pbWhiteBottom.TabStop = false;
			// 
			// pbGrayBottom
			//
			pbGrayBottom.BackColor = System.Drawing.SystemColors.ControlDark;
			pbGrayBottom.Dock = System.Windows.Forms.DockStyle.Top;
			pbGrayBottom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			pbGrayBottom.Location = new System.Drawing.Point(0, 0);
			pbGrayBottom.Name = "pbGrayBottom";
			pbGrayBottom.Size = new System.Drawing.Size(600, 1);
			pbGrayBottom.TabIndex = 0;
			pbGrayBottom.TabStop = false;
			// 
			// btnCancel
			// 
			this.m_ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_ButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_ButtonCancel.Location = new System.Drawing.Point(499, 12);
			this.m_ButtonCancel.Name = "btnCancel";
			this.m_ButtonCancel.Size = new System.Drawing.Size(96, 24);
			this.m_ButtonCancel.TabIndex = 4;
			this.m_ButtonCancel.Text = "Отмена";
			this.m_ButtonCancel.Anchor = System.Windows.Forms.AnchorStyles.Right|System.Windows.Forms.AnchorStyles.Bottom;
			// 
			// pnlTop
			// 
			pnlTop.BackColor = System.Drawing.SystemColors.Window;
			pnlTop.Controls.Add(m_StepSubDescription);
			pnlTop.Controls.Add(m_StepDescription);
			pnlTop.Dock = System.Windows.Forms.DockStyle.Top;
			pnlTop.Location = new System.Drawing.Point(0, 0);
			pnlTop.Name = "pnlTop";
			pnlTop.Size = new System.Drawing.Size(600, 60);
			pnlTop.TabIndex = 5;
			// 
			// lblStepSubDescription
			// 			
			this.m_StepSubDescription.Location = new System.Drawing.Point(58, 28);
			this.m_StepSubDescription.Name = "lblStepSubDescription";
			this.m_StepSubDescription.Size = new System.Drawing.Size(518, 28);			
			this.m_StepSubDescription.TabIndex = 6;
			this.m_StepSubDescription.Text = "[Описание шага]";
			this.m_StepSubDescription.UseMnemonic = false;
			// 
			// lblStepDescription
			// 
			this.m_StepDescription.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_StepDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.m_StepDescription.Location = new System.Drawing.Point(29, 12);
			this.m_StepDescription.Name = "lblStepDescription";
			this.m_StepDescription.Size = new System.Drawing.Size(470, 16);
			this.m_StepDescription.TabIndex = 5;
			this.m_StepDescription.Text = "[Описание шага]";
			this.m_StepDescription.UseMnemonic = false;
			// 
			// pbGrayTop
			// 
			pbGrayTop.BackColor = System.Drawing.SystemColors.ControlDark;
			pbGrayTop.Dock = System.Windows.Forms.DockStyle.Bottom;
			pbGrayTop.Location = new System.Drawing.Point(0, 58);
			pbGrayTop.Name = "pbGrayTop";
			pbGrayTop.Size = new System.Drawing.Size(600, 1);
			pbGrayTop.TabIndex = 3;
			pbGrayTop.TabStop = false;
			// 
			// pbWhiteTop
			// 
			pbWhiteTop.BackColor = System.Drawing.SystemColors.ControlLightLight;
			pbWhiteTop.Dock = System.Windows.Forms.DockStyle.Bottom;
			pbWhiteTop.Location = new System.Drawing.Point(0, 59);
			pbWhiteTop.Name = "pbWhiteTop";
			pbWhiteTop.Size = new System.Drawing.Size(600, 1);			
			pbWhiteTop.TabIndex = 2;
			pbWhiteTop.TabStop = false;
			// 
			// WizardBase
			//
			this.Size = new System.Drawing.Size(600, 400);
			// Any existing child controls are removed so only the two frame panels and the step
			// panels remain.
			this.Controls.Clear();
			this.Controls.Add(pnlTop);
			this.Controls.Add(pnlBottom);
			foreach(WizardStep ws in steps) 
			{
				ws.Panel.Dock = DockStyle.None;
				// Each step panel fills the area between the 60-pixel top panel and the 44-pixel
				// bottom panel: 400 - 60 - 44 = 296.
				ws.Panel.Location = new Point(0, 60);
				ws.Panel.Size = new Size(600, 296);
				// A panel already present is not added twice when two steps share it.
				if (!this.Controls.Contains(ws.Panel)) 
				{
					this.Controls.Add(ws.Panel);
				}
			}
			this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
			this.Size = new System.Drawing.Size(600, 400);
			pnlBottom.ResumeLayout(false);
			pnlTop.ResumeLayout(false);
			this.ResumeLayout(false);
			// Runs last because the default implementation subscribes to every step panel, which
			// must all be set by now.
			InitializeValidation();
			#endregion Designer

		}
		/// <summary>
		/// Starts the wizard.
		/// </summary>
		protected void StartWizard()
		{
			// The validator is initialized and run before the first step is shown.
			m_Validator.Initialize();
			ValidateControls();
			GoToStep(GetNextStep(currentStep));
		}

		/// <summary>
		/// Closes the wizard.
		/// </summary>
		/// <param name="dialogResult">The dialog result.</param>
		protected void CloseWizard(DialogResult dialogResult) {
			ParentForm.DialogResult = dialogResult;
		}

		/// <summary>
		/// Saves Data - this is how the form saves the data from the dialog
		/// </summary>
		/// <returns>true if OK, false if not</returns>
		public virtual bool DataSave()
		{
			Save();
			// Save runs first even when validation fails; CommitChanges is only reached when the
			// validator reports valid.
			return m_Validator.Validated && CommitChanges();
		}

		/// <summary>
		/// Loads data, how the form starts off
		/// </summary>
		public virtual void DataLoad()
		{
			StartChanges();
		}
	}
}
