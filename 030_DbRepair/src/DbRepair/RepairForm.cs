using System;
using System.Threading;
using System.Windows.Forms;

namespace DbRepair
{
    /// <summary>
    /// Window of the repair: its progress lines and a Cancel button; it closes when the repair ends.
    /// </summary>
    public class RepairForm : Form
    {
        private readonly TextBox output = new TextBox { Multiline = true, ReadOnly = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
        private readonly Button cancel = new Button { Text = "Cancel", Dock = DockStyle.Bottom };

        public RepairForm(RepairJob job)
        {
            Text = Application.ProductName;
            Width = 500;
            Height = 300;
            Controls.Add(output);
            Controls.Add(cancel);
            cancel.Click += (s, e) => job.Cancellation.Cancel();
            job.Message += line => BeginInvoke((Action)(() => output.AppendText(line + Environment.NewLine)));
            Shown += (s, e) => new Thread(() =>
            {
                job.Run();
                BeginInvoke((Action)Close);
            }) { IsBackground = true }.Start();
        }
    }
}
