using System.Windows.Forms;

namespace AMAOfficeAddinInstaller
{
    /// <summary>
    /// Progress window of the installer: the messages of the running step, one after another.
    /// ProgressDialogMessageWriter shows it and passes each message through ShowMessage on the
    /// window's thread.
    /// </summary>
    public class ProgressDialog : Form
    {
        private readonly TextBox messages = new TextBox
        {
            Multiline = true,
            ReadOnly = true,
            ScrollBars = ScrollBars.Vertical,
            Dock = DockStyle.Fill
        };

        public ProgressDialog()
        {
            Width = 520;
            Height = 320;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Controls.Add(messages);
        }

        public void ShowMessage(string message)
        {
            messages.AppendText(message);
        }
    }
}
