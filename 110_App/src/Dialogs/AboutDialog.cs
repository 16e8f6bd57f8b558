/*
 * Shows a fixed informational dialog whose texts come from designer resources; on load it scales
 * itself by screen DPI, and the close button just closes it.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using GARTARO.Domain;

namespace Dialogs
{
    public partial class AboutDialog : Form
    {
        public AboutDialog()
        {
            this.InitializeComponent();
        }

        private void OnCloseClick(Object sender, EventArgs e)
        {
            this.Close();
        }

        private void OnFormLoad(Object sender, EventArgs e)
        {
            this.DPIFormSet();
        }

        /// <summary>
        /// The factor is horizontal DPI over 96, so 120 DPI gives 1.25; nothing changes at 96 DPI
        /// or when font or DPI auto-scaling is on.
        /// </summary>
        private void DPIFormSet()
        {
            float dpiForm = 1f;
            float dpiWindows = 96f;
            using (Graphics graphics = this.CreateGraphics())
            {
                dpiForm = (graphics.DpiX / dpiWindows);
            }
            if (dpiForm == 1f) { return; }
            if (this.AutoScaleMode == AutoScaleMode.Font || this.AutoScaleMode == AutoScaleMode.Dpi) { return; }
            // Auto-scaling is not active here, so the explicit Scale is the only one applied.
            this.AutoScaleMode = AutoScaleMode.None;
            this.Scale(new SizeF(dpiForm, dpiForm));
        }
    }
}
