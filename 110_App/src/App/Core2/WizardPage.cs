using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using App.Grid;
using App.Resources;

#pragma warning disable 1591

namespace App.Core2
{
    /// <summary>
    /// Provide a user control that can be embedded within the client area of a wizard form.
    /// </summary>
    public class WizardPage : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Provides a collection of the wizard pages.
        /// </summary>
        private FocusTarget[] pages;

        /// <summary>
        /// The questions that are presented to the user.
        /// </summary>
        public System.Windows.Forms.Label TitleLabel;

        /// <summary>
        /// Instructions displayed under every question.
        /// </summary>
        public System.Windows.Forms.Label DescriptionLabel;

        /// <summary>
        /// The next Button.
        /// </summary>
        public System.Windows.Forms.Button NextButton;

        /// <summary>
        /// The previous Button.
        /// </summary>
        public System.Windows.Forms.Button BackButton;

        /// <summary>
        /// The Cancel Button.
        /// </summary>
        public System.Windows.Forms.Button CancelButton;

        /// <summary>
        /// The Help Button.
        /// </summary>
        public System.Windows.Forms.Button HelpButton;

        /// <summary>
        /// Supplies a state object used to perform validation on a group of controls.
        /// </summary>
        protected global::App.Grid.FormValidator navigator;

        /// <summary>
        /// The next Button.
        /// </summary>
        public System.Windows.Forms.Button GetNextButton
        {
            get { return this.NextButton; }
        }

        /// <summary>
        /// The Cancel Button.
        /// </summary>
        public System.Windows.Forms.Button GetCancelButton
        {
            get { return this.CancelButton; }
        }

        /// <summary>
        /// Gets the current page.
        /// </summary>
        /// <returns>Reference to the current page.</returns>
        protected FocusTarget CurrentStep
        {
            get
            {
                // The index stays -1 until the first page is shown. Before that, no step is
                // current and this returns null.
                if (this.currentIndex != -1)
                {
                    return this.pages[this.currentIndex];
                }

                return null;
            }
        }

        /// <summary>
        /// Provides a stack that contains a history of the navigated pages 
        /// for use when hitting 'Back'.
        /// </summary>
        private System.Collections.Stack history = new System.Collections.Stack(10);

        /// <summary>
        /// Index of the current page.
        /// </summary>
        private int currentIndex = -1;

        /// <summary>
        /// Creates the wizard and its validation state.
        /// </summary>
        protected WizardPage()
        {
            // --------------------------------------------------------------------------------
            //  Create the state object with the validators
            // --------------------------------------------------------------------------------
            this.navigator = new global::App.Grid.FormValidator();
        }

        /// <summary>
        /// Performs custom work before the final validation.
        /// </summary>
        protected virtual void OnValidating()
        {
        }

        /// <summary>
        /// Performs custom initialization when the wizard is activated.
        /// </summary>
        protected virtual void OnStepEntering()
        {
        }

        /// <summary>
        /// Sets the title of the form.
        /// </summary>
        protected System.String SetFormTitle
        {
            // This requires the control to already be placed on a form, because ParentForm is null
            // before that.
            set { this.ParentForm.Text = value; }
        }

        /// <summary>
        /// Initializes the object before the wizard is shown.
        /// </summary>
        protected virtual void OnActivate()
        {
            this.OnStepEntering();
        }

        /// <summary>
        /// Wizard data is valid on startup by default.
        /// </summary>
        protected virtual bool CanProceed()
        {
            return true;
        }

        /// <summary>
        /// Handles the Load event.
        /// Hooks up the click event handlers for the next, back and help buttons.
        /// </summary>
        /// <param name="e">Overridden.</param>
        protected override void OnLoad(System.EventArgs e)
        {
            base.OnLoad(e);

            // --------------------------------------------------------------------------------
            //  Set up click handlers for the buttons
            // --------------------------------------------------------------------------------
            if (this.NextButton != null)
            {
                this.NextButton.Click += this.OnNextClick;
            }

            if (this.BackButton != null)
            {
                this.BackButton.Click += this.OnBackClick;
            }

            if (this.HelpButton != null)
            {
                this.HelpButton.Click += this.OnHelpClick;
            }
        }

        /// <summary>
        /// Displays the page at the specified index.
        /// An index past the last page throws an exception.
        /// </summary>
        /// <param name="index">Zero-based index into pages array.</param>
        private void ShowStep(int index)
        {
            // --------------------------------------------------------------------------------
            //  Dissalow navigation past the end
            // --------------------------------------------------------------------------------
            if (index >= this.pages.GetLength(0))
            {
                throw new System.IndexOutOfRangeException(StringTable.PageIndexErrorPrefix() + index.ToString() + StringTable.PageIndexErrorSuffix());
            }

            // --------------------------------------------------------------------------------
            //  Remember what page we're on now
            // --------------------------------------------------------------------------------
            this.currentIndex = index;


            // --------------------------------------------------------------------------------
            //  Hide all of the controls
            // --------------------------------------------------------------------------------
            foreach (FocusTarget item in this.pages)
            {
                item.Anchor.Visible = false;
                item.Anchor.Enabled = false;
            }

            // --------------------------------------------------------------------------------
            //  Display title and instruction
            // --------------------------------------------------------------------------------
            FocusTarget page = this.pages[index];
            this.TitleLabel.Text = page.Title;
            this.DescriptionLabel.Text = page.Hint;

            // --------------------------------------------------------------------------------
            //  Disable the 'Back' button if this is the first page
            // --------------------------------------------------------------------------------
            this.BackButton.Enabled = (this.history.Count > 0);

            // --------------------------------------------------------------------------------
            //  Change the caption of the next button for the last page
            // --------------------------------------------------------------------------------
            this.NextButton.Text = page.Caption;

            // --------------------------------------------------------------------------------
            //  Display this page
            // --------------------------------------------------------------------------------
            page.Anchor.Visible = true;
            page.Anchor.Enabled = true;

            // --------------------------------------------------------------------------------
            //  Hide or show the Cancel Button
            // --------------------------------------------------------------------------------
            this.CancelButton.Visible = page.AutoFocus;

            // --------------------------------------------------------------------------------
            //  Let this wizard page know that it is now active
            // --------------------------------------------------------------------------------
            page.Focus();

            // --------------------------------------------------------------------------------
            //  Let implementing class know navigation has finished
            // --------------------------------------------------------------------------------
            this.OnStepChanged();
        }

        /// <summary>
        /// Displays help for this wizard.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event data.</param>
        private void OnHelpClick(System.Object sender, System.EventArgs e)
        {
            HelpService.ShowHelp(this, System.Windows.Forms.HelpNavigator.TableOfContents);
        }

        /// <summary>
        /// Handles the Click event for the Back button.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event data.</param>
        private void OnBackClick(System.Object sender, System.EventArgs e)
        {
            // --------------------------------------------------------------------------------
            //  Get the previous page
            // --------------------------------------------------------------------------------
            int prevPage = this.ResolvePreviousStep(this.currentIndex);

            // --------------------------------------------------------------------------------
            //  Only allow navigation if this is a valid page
            // --------------------------------------------------------------------------------
            if (prevPage != this.currentIndex)
            {
                // Next may have been disabled by a page, so it is re-enabled before going back.
                this.NextButton.Enabled = true;

                // --------------------------------------------------------------------------------
                //  Navigate
                // --------------------------------------------------------------------------------				
                this.ShowStep(prevPage);
            }
        }

        /// <summary>
        /// Gets the index of the previous wizard page by popping it 
        /// off the history stack.
        /// </summary>
        /// <param name="current">The current page.</param>
        /// <returns>Previous page.</returns>
        protected virtual int ResolvePreviousStep(int current)
        {
            // --------------------------------------------------------------------------------
            //  Check if the stack is empty
            // --------------------------------------------------------------------------------
            if (this.history.Count < 1)
            {
                return current;
            }

            // --------------------------------------------------------------------------------
            //  Pop the previous page off the stack
            // --------------------------------------------------------------------------------
            return (int)this.history.Pop();
        }

        /// <summary>
        /// Handles the Click event for the Next button.
        /// </summary>
        /// <param name="sender">Sender.</param>
        /// <param name="e">Event data.</param>
        private void OnNextClick(System.Object sender, System.EventArgs e)
        {
            // --------------------------------------------------------------------------------
            //  Show the wait cursor
            // --------------------------------------------------------------------------------
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;

            // --------------------------------------------------------------------------------
            //  Default the dialog result to OK.  It should be OK if this is the last page
            //  and there is no error thrown during processing.
            // --------------------------------------------------------------------------------
            this.ParentForm.DialogResult = (currentIndex == pages.GetLength(0) - 1
                            ? DialogResult.OK : DialogResult.None);

            try
            {
                // --------------------------------------------------------------------------------
                //  Get the next page
                // --------------------------------------------------------------------------------
                int nextPage = this.GetNextStep(currentIndex);

                // --------------------------------------------------------------------------------
                //  Stay on the current page if it may not be left
                // --------------------------------------------------------------------------------
                if (!this.CanLeaveStep(currentIndex, nextPage))
                {
                    this.ParentForm.DialogResult = DialogResult.None;

                    return;
                }

                // --------------------------------------------------------------------------------
                //  Close the form if this is the last page
                // --------------------------------------------------------------------------------
                if (this.ParentForm.DialogResult == DialogResult.OK)
                {
                    // On the last page nothing is pushed and no page is shown. The form just
                    // closes with the OK result.
                    this.ParentForm.Close();
                }
                else
                {
                    // --------------------------------------------------------------------------------
                    //  Push current page on to the stack
                    // --------------------------------------------------------------------------------
                    this.history.Push(currentIndex);

                    // --------------------------------------------------------------------------------
                    //  Navigate
                    // --------------------------------------------------------------------------------
                    this.ShowStep(nextPage);
                }
            }
            finally
            {
                // --------------------------------------------------------------------------------
                //  Restore the cursor
                // --------------------------------------------------------------------------------
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Gets the index of the next page.
        /// </summary>
        /// <param name="current">The current page.</param>
        /// <returns>Next page.</returns>
        protected virtual int GetNextStep(int current)
        {
            // Subclasses may override this to skip pages. The base version steps one forward, and
            // moving past the last page throws in ShowStep.
            return current + 1;
        }

        /// <summary>
        /// Validates wizard data when clicking next.
        /// </summary>
        /// <param name="current">The current page.</param>
        /// <param name="next">The next page.</param>
        /// <returns>Whether the wizard data is valid.</returns>
        protected virtual bool CanLeaveStep(int current, int next)
        {
            // --------------------------------------------------------------------------------
            //  Don't navigate until all validators pass
            // --------------------------------------------------------------------------------
            if (this.navigator.IsEmpty())
            {
                return true;
            }

            // --------------------------------------------------------------------------------
            //  Validation failed, warn the user
            // --------------------------------------------------------------------------------
            MessageDialogs.ShowWarning(this, StringTable.ValidationFailedMessage());
            return false;
        }

        /// <summary>
        /// Binds the visibility event of each wizard page to the current instance.
        /// </summary>
        protected virtual void HookStepVisibility()
        {
            foreach (FocusTarget page in this.pages)
            {
                page.Anchor.VisibleChanged += this.OnStepVisibilityChanged;
            }
        }

        /// <summary>
        /// Performs custom operations for each page as it becomes active.
        /// </summary>
        /// <param name="sender">The wizard page that is being rendered.</param>
        /// <param name="e">The event.</param>
        protected virtual void OnStepVisibilityChanged(System.Object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Gets invoked after navigation to a page; clears the validators.
        /// </summary>
        protected virtual void OnStepChanged()
        {
            this.navigator.ClearAll();
        }

        /// <summary>
        /// Initializes the internal state.
        /// </summary>
        protected void InitializeComponents(FocusTarget[] steps)
        {
            // This must be called before the control loads and before ShowStep runs, because
            // navigation reads this array.
            this.pages = steps;

            // --------------------------------------------------------------------------------
            //  Instantiate all of the controls
            // --------------------------------------------------------------------------------
            this.NextButton = new System.Windows.Forms.Button();
            this.BackButton = new System.Windows.Forms.Button();
            this.CancelButton = new System.Windows.Forms.Button();
            this.HelpButton = new System.Windows.Forms.Button();
            this.TitleLabel = new System.Windows.Forms.Label();
            this.DescriptionLabel = new System.Windows.Forms.Label();
            var managerPanel = new System.Windows.Forms.Panel();
            var topLine = new System.Windows.Forms.PictureBox();
            var bottomLine = new System.Windows.Forms.PictureBox();
            var headerPanel = new System.Windows.Forms.Panel();
            var darkLine = new System.Windows.Forms.PictureBox();
            var lightLine = new System.Windows.Forms.PictureBox();
            managerPanel.SuspendLayout();
            headerPanel.SuspendLayout();
            this.SuspendLayout();

            // pnlManager
            managerPanel.Controls.Add(this.HelpButton);
            managerPanel.Controls.Add(this.NextButton);
            managerPanel.Controls.Add(this.BackButton);
            managerPanel.Controls.Add(bottomLine);
            managerPanel.Controls.Add(this.CancelButton);
            managerPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            // The footer is 44 pixels high and docked to the bottom of the 400-pixel control,
            // which gives a top of 356.
            managerPanel.Location = new System.Drawing.Point(0, 356);
            managerPanel.Name = StringTable.ManagerPanelName();
            managerPanel.Size = new System.Drawing.Size(600, 44);
            managerPanel.TabIndex = 1;

            // btnHelp
            this.HelpButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.HelpButton.Location = new System.Drawing.Point(8, 12);
            this.HelpButton.Name = StringTable.HelpButtonName();
            this.HelpButton.Size = new System.Drawing.Size(96, 24);
            this.HelpButton.TabIndex = 5;
            this.HelpButton.Text = StringTable.HelpButtonText();

            // btnNext
            this.NextButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            // The buttons are 96 wide. Back spans 297 to 393, Next starts at 394, and Cancel spans
            // 499 to 595, leaving a 5-pixel right margin at width 600.
            this.NextButton.Location = new System.Drawing.Point(394, 12);
            this.NextButton.Name = StringTable.NextButtonName();
            this.NextButton.Size = new System.Drawing.Size(96, 24);
            this.NextButton.TabIndex = 3;
            this.NextButton.Text = StringTable.NextButtonText();
            this.NextButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));

            // btnBack
            this.BackButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.BackButton.Location = new System.Drawing.Point(297, 12);
            this.BackButton.Name = StringTable.BackButtonName();
            this.BackButton.Size = new System.Drawing.Size(96, 24);
            this.BackButton.TabIndex = 2;
            this.BackButton.Text = StringTable.BackButtonText();
            this.BackButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));

            // lblTopLine
            topLine.BackColor = System.Drawing.SystemColors.ControlLightLight;
            topLine.Dock = System.Windows.Forms.DockStyle.Top;
            topLine.Font = new System.Drawing.Font(StringTable.WizardFontName(), 8.25f, System.Drawing.FontStyle.Regular,
                                System.Drawing.GraphicsUnit.Point,
                                ((System.Byte)(0xCC)));
            topLine.Location = new System.Drawing.Point(0, 1);
            topLine.Name = StringTable.TopLineName();
            topLine.Size = new System.Drawing.Size(600, 1);
            topLine.TabIndex = 1;
            topLine.TabStop = false;

            // lblBottomLine
            bottomLine.BackColor = System.Drawing.SystemColors.ControlDark;
            bottomLine.Dock = System.Windows.Forms.DockStyle.Top;
            bottomLine.Font = new System.Drawing.Font(StringTable.WizardFontName(), 8.25f, System.Drawing.FontStyle.Regular,
                                System.Drawing.GraphicsUnit.Point,
                                ((System.Byte)(0xCC)));
            bottomLine.Location = new System.Drawing.Point(0, 0);
            bottomLine.Name = StringTable.BottomLineName();
            bottomLine.Size = new System.Drawing.Size(600, 1);
            bottomLine.TabIndex = 0;
            bottomLine.TabStop = false;

            // btnCancel
            this.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.CancelButton.Location = new System.Drawing.Point(499, 12);
            this.CancelButton.Name = StringTable.CancelButtonName();
            this.CancelButton.Size = new System.Drawing.Size(96, 24);
            this.CancelButton.TabIndex = 4;
            this.CancelButton.Text = StringTable.CachedString792();
            this.CancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));

            // pnlHeader
            headerPanel.BackColor = System.Drawing.SystemColors.Window;
            headerPanel.Controls.Add(this.DescriptionLabel);
            headerPanel.Controls.Add(this.TitleLabel);
            headerPanel.Dock = System.Windows.Forms.DockStyle.Top;
            headerPanel.Location = new System.Drawing.Point(0, 0);
            headerPanel.Name = StringTable.HeaderPanelName();
            headerPanel.Size = new System.Drawing.Size(600, 60);
            headerPanel.TabIndex = 5;

            // lblInstructions
            this.DescriptionLabel.Location = new System.Drawing.Point(58, 28);
            this.DescriptionLabel.Name = StringTable.DescriptionLabelName();
            this.DescriptionLabel.Size = new System.Drawing.Size(518, 28);
            this.DescriptionLabel.TabIndex = 6;
            this.DescriptionLabel.Text = StringTable.HeaderPlaceholderText();
            this.DescriptionLabel.UseMnemonic = false;

            // lblQuestion
            this.TitleLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.TitleLabel.Font = new System.Drawing.Font(StringTable.WizardFontName(), 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
                            ((System.Byte)(0xCC)));
            this.TitleLabel.Location = new System.Drawing.Point(29, 12);
            this.TitleLabel.Name = StringTable.TitleLabelName();
            this.TitleLabel.Size = new System.Drawing.Size(470, 16);
            this.TitleLabel.TabIndex = 5;
            this.TitleLabel.Text = StringTable.HeaderPlaceholderText();
            this.TitleLabel.UseMnemonic = false;

            // lblDarkLine
            darkLine.BackColor = System.Drawing.SystemColors.ControlDark;
            darkLine.Dock = System.Windows.Forms.DockStyle.Bottom;
            darkLine.Location = new System.Drawing.Point(0, 58);
            darkLine.Name = StringTable.DarkLineName();
            darkLine.Size = new System.Drawing.Size(600, 1);
            darkLine.TabIndex = 3;
            darkLine.TabStop = false;

            // lblLightLine
            lightLine.BackColor = System.Drawing.SystemColors.ControlLightLight;
            lightLine.Dock = System.Windows.Forms.DockStyle.Bottom;
            lightLine.Location = new System.Drawing.Point(0, 59);
            lightLine.Name = StringTable.LightLineName();
            lightLine.Size = new System.Drawing.Size(600, 1);
            lightLine.TabIndex = 2;
            lightLine.TabStop = false;

            // EmbeddedWizard
            this.Size = new System.Drawing.Size(600, 400);
            // Any existing child controls are removed, so only the header, the footer and the
            // given pages remain.
            this.Controls.Clear();

            // Add the header and footer panels.
            this.Controls.Add(headerPanel);
            this.Controls.Add(managerPanel);

            // Add the wizard pages.
            foreach (FocusTarget step in steps)
            {
                // Each page is placed between the 60-pixel header and the 44-pixel footer, so its
                // height is 400 - 60 - 44 = 296.
                step.Anchor.Dock = System.Windows.Forms.DockStyle.None;
                step.Anchor.Location = new System.Drawing.Point(0, 60);
                step.Anchor.Size = new System.Drawing.Size(600, 296);

                // Only add this wizard page if it isn't already on the form.
                if (!this.Controls.Contains(step.Anchor))
                {
                    this.Controls.Add(step.Anchor);
                }
            }

            this.Font = new System.Drawing.Font(StringTable.WizardFontName(), 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
                            ((System.Byte)(0xCC)));
            this.Size = new System.Drawing.Size(600, 400);
            managerPanel.ResumeLayout(false);
            headerPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            // Visibility hooks are attached after all pages are added, so each page is hooked
            // exactly once for each call.
            this.HookStepVisibility();
        }

        /// <summary>
        /// Resets the validators and navigates to the next page.
        /// </summary>
        protected void ResetWizard()
        {
            this.navigator.Activate();
            this.OnStepChanged();
            // Starting from index -1, the base GetNextStep goes to page 0. The history is not
            // cleared here.
            this.ShowStep(this.GetNextStep(this.currentIndex));
        }

        /// <summary>
        /// Sets the DialogResult of the Form that contains this control.
        /// </summary>
        /// <param name="result">The dialog result.</param>
        protected void SetDialogResult(System.Windows.Forms.DialogResult result)
        {
            this.ParentForm.DialogResult = result;
        }

        /// <summary>
        /// Performs final validation before closing form.
        /// </summary>
        /// <returns>Whether the wizard data is valid.</returns>
        public virtual bool ValidatePage()
        {
            OnValidating();
            // Both the validator set and CanProceed must agree. OnValidating runs first so that it
            // can still add or clear validators.
            return this.navigator.IsEmpty() && this.CanProceed();
        }

        /// <summary>
        /// Performs final initialization before showing form.
        /// </summary>
        public virtual void Activate()
        {
            this.OnActivate();
        }
    }
}
