using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Windows.Forms;
namespace App.Import2
{
    /// <summary>
    /// Displays a system’s standard modal dialogs to select a color, file for opening, or file for saving it.
    /// </summary>    
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DialogHost : System.Windows.Forms.Form
    {
        /// <summary>
        /// A dialog for file operations.
        /// </summary>
        private System.Windows.Forms.CommonDialog dialog;
        /// <summary>
        /// A normal form for showing as a modal dialog.
        /// </summary>
        private System.Windows.Forms.Form form;
        /// <summary>
        /// Represents any window that is displayed in the Windows operating system.
        /// </summary>
        private System.Windows.Forms.IWin32Window owner;
        /// <summary>
        /// Timer that shows the wrapped dialog after this form is loaded.
        /// </summary>
        private System.Windows.Forms.Timer timer;
        /// <summary>
        /// The host is an invisible 1x1, fully transparent form that never shows in the taskbar; it
        /// only gives the wrapped dialog a loaded window to run from.
        /// </summary>
        private DialogHost(System.Windows.Forms.CommonDialog dialog)
        {

            this.dialog = dialog;

            Size = new System.Drawing.Size(1, 1);
            this.Visible = false;
            ShowInTaskbar = false;

            Opacity = 0.0;
        }

        private DialogHost(System.Windows.Forms.Form form, System.Windows.Forms.IWin32Window owner)
        {

            this.form = form;
            this.owner = owner;

            Size = new System.Drawing.Size(1, 1);
            this.Visible = false;
            ShowInTaskbar = false;

            Opacity = 0.0;

        }
        /// <summary>
        /// Shows the dialog form with specified owner.
        /// </summary>
        /// <returns></returns>
        public static System.Windows.Forms.DialogResult ShowFormDialog(System.Windows.Forms.IWin32Window owner, System.Windows.Forms.Form form)
        {
            return new DialogHost(form, owner).ShowDialog(owner);
        }
        /// <summary>
        /// Displays a dialog of type System.Windows.Forms.OpenFileDialog or System.Windows.Forms.SaveFileDialog. Or opens a Color dialog instead of the both above listed types.
        /// </summary>
        /// <param name="owner">System.IWin32Window that represents the owner window of the dialog box.</param>
        /// <param name="dialog">The dialog to show.</param>
        /// <returns>System.Windows.Forms.DialogResult.OK if the user clicked OK in the dialog box; otherwise, System.Windows.Forms.DialogResult.Cancel.</returns>
        public static System.Windows.Forms.DialogResult ShowCommonDialog(System.Windows.Forms.IWin32Window owner, System.Windows.Forms.CommonDialog dialog)
        {
            return new DialogHost(dialog).ShowDialog(owner);
        }

        private void OnTimerTick(object sender, System.EventArgs e)
        {
            timer.Stop();
            if (dialog != null)
            {
                // The inner dialog runs from a timer tick, after the host has finished loading;
                // its result becomes the host's result.
                DialogResult = dialog.ShowDialog(this);
                dialog = null;
                // The timer restarts with the dialog cleared, so the next tick reaches the Close
                // branch and the host returns the stored result.
                timer.Start();
                return;
            }
            if (form != null)
            {
                DialogResult = form.ShowDialog(owner);
                form = null;
                timer.Start();
                return;
            }

            // Clearing the field before Close means a tick after closing finds nothing left to
            // show.
            timer = null;

            Close();
        }
        /// <summary>
        /// Raises the Load event.
        /// </summary>
        /// <param name="e">An EventArgs that contains the event data.</param>
        protected override void OnLoad(System.EventArgs e)
        {
            timer = new Timer();
            // One millisecond only defers to the next message loop pass; the host does not wait on
            // any real time.
            timer.Interval = 1;
            timer.Tick += OnTimerTick;
            timer.Start();
        }
    }
}
