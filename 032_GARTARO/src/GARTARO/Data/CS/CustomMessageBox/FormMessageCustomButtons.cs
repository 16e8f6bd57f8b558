using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.CustomMessageBox
{
    /// <summary>
    /// A message box with up to three buttons of the caller's texts (an empty text leaves its button out)
    /// and, when asked, a "don't show again" box; CustomButtonResult tells which button closed it.
    /// </summary>
    public class FormMessageCustomButtons : Form
    {
        private readonly CheckBox _dontShowAgain = new CheckBox();

        public CustomButtonResult CustomButtonResult { get; private set; } = CustomButtonResult.None;

        public bool DontShowAgain => _dontShowAgain.Checked;

        public FormMessageCustomButtons(string text, string caption, string button1Text, string button2Text, string button3Text,
            Icon icon, int width, bool showDontShowAgain = false)
        {
            Text = caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            Width = width;

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            AddButton(buttons, button3Text, CustomButtonResult.Button3);
            AddButton(buttons, button2Text, CustomButtonResult.Button2);
            AddButton(buttons, button1Text, CustomButtonResult.Button1);
            if (showDontShowAgain)
            {
                _dontShowAgain.Text = "Больше не показывать";
                _dontShowAgain.AutoSize = true;
                buttons.Controls.Add(_dontShowAgain);
            }
            var message = new Label { Text = text, AutoSize = true, MaximumSize = new Size(width - 90, 0), Location = new Point(icon == null ? 12 : 58, 16) };
            if (icon != null)
            {
                Controls.Add(new PictureBox { Image = icon.ToBitmap(), Location = new Point(12, 12), Size = new Size(32, 32) });
            }
            Controls.Add(message);
            Controls.Add(buttons);
            Height = Math.Max(message.PreferredHeight + 24, 48) + buttons.PreferredSize.Height + (Height - ClientSize.Height) + 16;
        }

        private void AddButton(FlowLayoutPanel panel, string text, CustomButtonResult result)
        {
            if (string.IsNullOrEmpty(text))
            {
                return;
            }
            var button = new Button { Text = text, AutoSize = true, MinimumSize = new Size(96, 24) };
            button.Click += (sender, e) =>
            {
                CustomButtonResult = result;
                DialogResult = DialogResult.OK;
            };
            panel.Controls.Add(button);
        }
    }
}
