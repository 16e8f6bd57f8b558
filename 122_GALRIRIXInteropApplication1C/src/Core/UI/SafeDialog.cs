using System;
using System.Windows.Forms;
using System.Drawing;

namespace GALRIRIX.Interop.Application1C.Core.UI
{
    /// <summary>
    /// Safe dialog.  Initializes a common dialog safely.
    /// Safely runs a dialog box in the message pump of
    /// its parent window, avoiding some of the remoting
    /// and Invocation exceptions that can otherwise occur.
    /// 
    /// Note that this class uses a Timer to start the dialog
    /// from the message loop of an invisible host form.
    /// </summary>
    public class SafeDialog : Form
    {
        System.Windows.Forms.Timer timer;
        CommonDialog	m_CommonDialog			= null;
        Form			m_Dialog				= null;
        IWin32Window	parent					= null;

        /// <summary>
        /// The host is a hidden 1×1 form with no taskbar entry. It is shown modally only so that
        /// its message loop can run the real dialog.
        /// </summary>
        private SafeDialog(CommonDialog std_form)
        {
            m_CommonDialog = std_form;
            this.Size = new Size(1, 1);
            this.Visible = false;
            this.ShowInTaskbar = false;
            this.Opacity = 0;
        }

        private SafeDialog(Form std_form, IWin32Window win)
        {
            m_Dialog = std_form;
            parent = win;
            this.Size = new Size(1, 1);
            this.Visible = false;
            this.ShowInTaskbar = false;
            this.Opacity = 0;
        }

        public static DialogResult Show(IWin32Window win, Form std_form)
        {
            return new SafeDialog(std_form, win).ShowDialog(win);
        }

        public static DialogResult Show(IWin32Window win, CommonDialog std_form)
        {
            return new SafeDialog(std_form).ShowDialog(win);
        }

        private void TimerEventProcessor(Object myObject, EventArgs myEventArgs) {
            // The timer is stopped while the inner dialog is open so Tick does not fire again.
            // After the dialog it is restarted, and on the next tick both fields are null, so the
            // host closes and returns the DialogResult set here.
            timer.Stop();
            if (m_CommonDialog != null)
            {
                DialogResult = m_CommonDialog.ShowDialog(this);
                m_CommonDialog = null;
                timer.Start();
            }
            else
                if (m_Dialog != null)
                {
                    DialogResult = m_Dialog.ShowDialog(parent);
                    m_Dialog = null;
                    timer.Start();
                }
                else
                {
                    timer = null;
                    Close();
                }
        }

        protected override void OnLoad(EventArgs e)
        {
            timer = new System.Windows.Forms.Timer();
            // With a 1 ms interval, the dialog starts almost at once, from the host's own message
            // loop after the host is loaded.
            timer.Interval = 1;
            timer.Tick += new System.EventHandler(TimerEventProcessor);
            timer.Start();
        }
    }
}
