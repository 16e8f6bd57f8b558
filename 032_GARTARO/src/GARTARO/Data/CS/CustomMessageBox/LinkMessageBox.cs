using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.CustomMessageBox
{
    /// <summary>
    /// A message box whose text holds a link: the part of the text from linkStart, linkLength long,
    /// opens the link (a page, a file or a mailto address).
    /// </summary>
    public static class LinkMessageBox
    {
        public static DialogResult Show(IWin32Window owner, string text, int linkStart, int linkLength, string link, string caption, MessageBoxIcon icon, MessageBoxButtons buttons, int width)
        {
            using (var form = new Form { Text = caption, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false, Width = width })
            {
                var panel = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, AutoSize = true, Padding = new Padding(8) };
                foreach (var button in ButtonsOf(buttons))
                {
                    panel.Controls.Add(new Button { Text = button.Item1, AutoSize = true, MinimumSize = new Size(96, 24), DialogResult = button.Item2 });
                }
                Icon systemIcon = IconOf(icon);
                var message = new LinkLabel { Text = text, AutoSize = true, MaximumSize = new Size(width - 90, 0), Location = new Point(systemIcon == null ? 12 : 58, 16) };
                bool hasLink = linkStart >= 0 && linkLength > 0 && linkStart + linkLength <= text.Length;
                message.LinkArea = hasLink ? new LinkArea(linkStart, linkLength) : new LinkArea(0, 0);
                message.LinkClicked += (sender, e) => Process.Start(link);
                if (systemIcon != null)
                {
                    form.Controls.Add(new PictureBox { Image = systemIcon.ToBitmap(), Location = new Point(12, 12), Size = new Size(32, 32) });
                }
                form.Controls.Add(message);
                form.Controls.Add(panel);
                form.Height = Math.Max(message.PreferredHeight + 24, 48) + panel.PreferredSize.Height + (form.Height - form.ClientSize.Height) + 16;
                return owner == null ? form.ShowDialog() : form.ShowDialog(owner);
            }
        }

        private static Tuple<string, DialogResult>[] ButtonsOf(MessageBoxButtons buttons)
        {
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel: return new[] { Tuple.Create("Отмена", DialogResult.Cancel), Tuple.Create("OK", DialogResult.OK) };
                case MessageBoxButtons.YesNo: return new[] { Tuple.Create("Нет", DialogResult.No), Tuple.Create("Да", DialogResult.Yes) };
                case MessageBoxButtons.YesNoCancel: return new[] { Tuple.Create("Отмена", DialogResult.Cancel), Tuple.Create("Нет", DialogResult.No), Tuple.Create("Да", DialogResult.Yes) };
                default: return new[] { Tuple.Create("OK", DialogResult.OK) };
            }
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
    }
}
