/*
 * Base form that hosts one wizard page produced by a subclass's CreateSheet, styles and lays it
 * out, and takes its caption and help behaviour from a ReportSettings. Initialize must run once
 * before the form is shown, either from the constructor or later by the caller. Its order matters:
 * the page must exist before fonts and layout are applied, and layout must follow
 * InitializeComponent so its size and caption replace the designer values. On Load, the help
 * button's click handlers are replaced when the settings supply a non-empty Separator value.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using App.Core2;
using App.Formats2;
using App.Resources;

namespace App.Import2
{
    /// <summary>
    /// Base class for forms hosting a wizard page.
    /// </summary>
    public abstract class ReportForm : Form
    {
        #region Protected fields

        /// <summary>
        /// Page created by CreateSheet. Several members cast it to WizardForm and fail with a
        /// NullReferenceException if it is a different WizardPage.
        /// </summary>
        protected WizardPage Sheet;
        
        public ReportSettings Report;

        private IContainer components;
        
        #endregion
        #region Protected methods

        /// <summary>
        /// Creates the wizard page hosted by this form.
        /// </summary>
        /// <returns>New wizard page.</returns>
        protected abstract WizardPage CreateSheet();
        
        public System.Collections.IList GetItems()
        {
            // Requires that Initialize has run and that Sheet is a WizardForm.
            return (Sheet as WizardForm).GetNextButton();
        }

        #endregion
        
        #region Constructors

        public ReportForm(ReportSettings report)
            : this(report, true)
        { }

        /// <summary>
        /// With initialize false, Sheet stays null until Initialize is called, and the members that
        /// use it fail before then.
        /// </summary>
        public ReportForm(ReportSettings report, bool initialize)
        {
            Report = report;
            if (initialize)
            {
                Initialize();
            }
        }

        #endregion
        #region Public methods

        public void SetItems(IRecordMapper items)
        {
            (Sheet as WizardForm).Document = items;
        }

        public void Initialize()
        {
            Sheet = CreateSheet();

            // The result of Report.StartWorker is stored in the static SettingsEditor.lastTitle,
            // which every form in the process shares.
            SettingsEditor.lastTitle = Report.StartWorker();
            Xceed.Grid.Licenser.LicenseKey = StringTable.GridLicenseKey();
            ApplyButtonFonts();
            InitializeComponent();
            LayoutSheet(Sheet);

            // The help link is attached only when the form loads.
            Load += this.OnFormLoad;
        }

        
        #endregion
        #region Protected methods

        private void OnFormLoad(object sender, System.EventArgs e)
        {
            AttachHelpLink();
        }
        
        private void ApplyButtonFonts()
        {
            Sheet.CancelButton.Font = new System.Drawing.Font(StringTable.ButtonFontName(), 10.0f);
            Sheet.HelpButton.Font = new System.Drawing.Font(StringTable.ButtonFontName(), 10.0f);
            Sheet.NextButton.Font = new System.Drawing.Font(StringTable.ButtonFontName(), 10.0f);
            Sheet.BackButton.Font = new System.Drawing.Font(StringTable.ButtonFontName(), 10.0f);
            // The back button text is BackButtonFormat with a left arrow inserted as its first
            // argument.
            Sheet.BackButton.Text = string.Format(StringTable.BackButtonFormat(), '←'.ToString());

            // The help button is visible only when Report.Stop() returns true.
            Sheet.HelpButton.Visible = Report.Stop();
        }

        private void AttachHelpLink()
        {
            if (Report != null && !string.IsNullOrEmpty(Report.Separator()))
            {
                // Existing click handlers are removed first, so a click only opens the Separator
                // target.
                DetachClickHandlers(Sheet.HelpButton);
                Sheet.HelpButton.Click += new System.EventHandler(OnHelpClicked);
            }
        }

        private void OnHelpClicked(object sender, System.EventArgs e)
        {
            // Process.Start hands the Separator value to the shell, which opens it as a file,
            // document or URL.
            System.Diagnostics.Process.Start(Report.Separator());
        }
        protected void DetachClickHandlers(Control control)
        {
            // Reads the static key object Control uses for its click event, through a non-public
            // field named in the string table. If that field does not exist, GetField returns null
            // and this line throws.
            object key = typeof(Control).GetField(StringTable.ClickEventFieldName(), System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic).GetValue(control);
            EventHandlerList handlers = (EventHandlerList)control.GetType().GetProperty(StringTable.EventsPropertyName(), System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(control, null);
            // Removes the whole delegate stored under that key, which drops every handler
            // subscribed to Click at once.
            handlers.RemoveHandler(key, handlers[key]);
        }

        private void LayoutSheet(WizardPage page)
        {
            Sheet.Dock = DockStyle.Fill;
            Sheet.Font = new System.Drawing.Font(StringTable.PanelFontName(), 8.25F, System.Drawing.FontStyle.Regular,
                System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            Sheet.Name = StringTable.PanelControlName();
            Sheet.Size = new System.Drawing.Size(750, 650);
            Sheet.TabIndex = 0;
         
            // The form's minimum and current size come from the page's preferred size, overriding
            // the ClientSize set in InitializeComponent.
            MinimumSize = Size = (page as WizardForm).ComputePreferredSize();

            Controls.Add(page);

            // Fixed pixel offsets move the help button right by 8, the other three buttons left by
            // 16, and the title and description labels left by 13.
            const int helpShift = 8;
            const int buttonShift = -16;
            const int labelShift = -13;
            ShiftHorizontally(page.HelpButton, helpShift);
            ShiftHorizontally(page.NextButton, buttonShift);
            ShiftHorizontally(page.BackButton, buttonShift);
            ShiftHorizontally(page.CancelButton, buttonShift);
            
            ShiftHorizontally(page.TitleLabel, labelShift);
            ShiftHorizontally(page.DescriptionLabel, labelShift);
            
            // Replaces the designer caption with the settings' footer text.
            Text = Report.Footer();

            // Closing the form disposes the page.
            Closed += new System.EventHandler(OnFormClosed);
        }

        private void ShiftHorizontally(Control control, int offset)
        {
            control.Location = new System.Drawing.Point(control.Location.X + offset, control.Location.Y);
        }

        #endregion
        
        #region Implementation of IDisposable
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);

        }
        #endregion

        private void InitializeComponent()
        {
            SuspendLayout();
            AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            ClientSize = new System.Drawing.Size(750, 650);
            Name = StringTable.FormName();
            ShowIcon = false;
            ShowInTaskbar = false;
            SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = StringTable.FormTitle();
            ResumeLayout(false);
        }

        private void OnFormClosed(object sender, System.EventArgs e)
        {
            if (Sheet != null)
            {
                Sheet.Dispose();
            }
        }
    }
}
