using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using App.Resources;

#pragma warning disable 1591

namespace App.Core2
{

    /// <summary>
    /// Provides a Form that embeds a <see cref="WizardPage"/>
    /// to emulate a wizard interface.
    /// </summary>
    public class WizardForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Provides the components collection.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Provides the wizard control.
        /// </summary>
        private WizardPage wizard;

        /// <summary>
        /// Creates the form around a wizard control.
        /// </summary>
        public WizardForm(WizardPage page)
        {
            // --------------------------------------------------------------------------------
            //  Initialize the controls
            // --------------------------------------------------------------------------------
            this.InitializeComponent();


            // --------------------------------------------------------------------------------
            //  Add the wizard
            // --------------------------------------------------------------------------------
            wizard = page;
            // The form's client size is taken from the page before the page is docked, so the
            // wizard's designed size decides the window size.
            this.ClientSize = page.Size;
            page.Dock = System.Windows.Forms.DockStyle.Fill;
            page.Location = new System.Drawing.Point(0, 0);
            this.Controls.Add(page);
            page.Parent = this;


            // --------------------------------------------------------------------------------
            //  Allow page to do pre-display initialization
            // --------------------------------------------------------------------------------
            page.Activate();
        }

        /// <summary>
        /// Handles the dispose of the object.
        /// </summary>
        /// <param name="disposing">Disposing.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes the form.
        /// </summary>
        private void InitializeComponent()
        {
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(544, 266);
            this.Name = StringTable.WizardFormName();
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = StringTable.WizardFormName();
            this.Closing += this.WizardFormClosing;
        }

        /// <summary>
        /// Handles the Closing event.
        /// </summary>
        /// <param name="sender">Source.</param>
        /// <param name="e">Event information.</param>
        private void WizardFormClosing(System.Object sender, CancelEventArgs e)
        {
            // --------------------------------------------------------------------------------
            //  Let the wizard run its final validation
            // --------------------------------------------------------------------------------
            this.wizard.ValidatePage();
        }
    }
}
