using System;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.CustomMessageBox
{
    /// <summary>
    /// A message box with the standard buttons and icon of MessageBox and a "don't show again" box
    /// (DontShowAgain).
    /// </summary>
    public class FormMessageWithCheckBox : Form
    {
        private readonly CheckBox _dontShowAgain = new CheckBox();

        public bool DontShowAgain => _dontShowAgain.Checked;

        public FormMessageWithCheckBox(string text, string caption, MessageBoxIcon icon, MessageBoxButtons buttons, int width)
        {
            Text = caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            Width = width;

            var panel = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel:
                    AddButton(panel, "Отмена", DialogResult.Cancel);
                    AddButton(panel, "OK", DialogResult.OK);
                    break;
                case MessageBoxButtons.YesNo:
                    AddButton(panel, "Нет", DialogResult.No);
                    AddButton(panel, "Да", DialogResult.Yes);
                    break;
                case MessageBoxButtons.YesNoCancel:
                    AddButton(panel, "Отмена", DialogResult.Cancel);
                    AddButton(panel, "Нет", DialogResult.No);
                    AddButton(panel, "Да", DialogResult.Yes);
                    break;
                default:
                    AddButton(panel, "OK", DialogResult.OK);
                    break;
            }
            _dontShowAgain.Text = "Больше не показывать";
            _dontShowAgain.AutoSize = true;
            panel.Controls.Add(_dontShowAgain);

            Icon systemIcon = IconOf(icon);
            var message = new Label { Text = text, AutoSize = true, MaximumSize = new Size(width - 90, 0), Location = new Point(systemIcon == null ? 12 : 58, 16) };
            if (systemIcon != null)
            {
                Controls.Add(new PictureBox { Image = systemIcon.ToBitmap(), Location = new Point(12, 12), Size = new Size(32, 32) });
            }
            Controls.Add(message);
            Controls.Add(panel);
            Height = Math.Max(message.PreferredHeight + 24, 48) + panel.PreferredSize.Height + (Height - ClientSize.Height) + 16;
        }

        private static Icon IconOf(MessageBoxIcon icon)
        {
            switch (icon)
            {
                case MessageBoxIcon.Error: return SystemIcons.Error;
                case MessageBoxIcon.Question: return SystemIcons.Question;
                case MessageBoxIcon.Warning: return SystemIcons.Warning;
                case MessageBoxIcon.Information: return SystemIcons.Information;
                default: return null;
            }
        }

        private void AddButton(FlowLayoutPanel panel, string text, DialogResult result)
        {
            var button = new Button { Text = text, AutoSize = true, MinimumSize = new Size(96, 24), DialogResult = result };
            panel.Controls.Add(button);
        }
    }
}
