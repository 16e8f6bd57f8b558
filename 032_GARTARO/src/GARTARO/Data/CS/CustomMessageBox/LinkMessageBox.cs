using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace GARTARO.Data.CS.CustomMessageBox
{
    /// <summary>
    /// A message box whose text holds one link: the part of the text at linkStart, linkLength
    /// characters long, opens link (a file, a web address or a mailto:) when clicked. Written from
    /// its callers (the warnings of the main program); the buttons and icon are those of MessageBox.
    /// </summary>
    public static class LinkMessageBox
    {
        public static DialogResult Show(IWin32Window owner, string text, int linkStart, int linkLength, string link,
            string caption, MessageBoxIcon icon, MessageBoxButtons buttons, int width)
        {
            using (var form = new FormMessageWithCheckBox(text, caption, icon, buttons, width))
            {
                // The plain label of the message box becomes a link label over the same text.
                foreach (Control control in new System.Collections.ArrayList(form.Controls))
                {
                    foreach (Control inner in control.Controls)
                    {
                        if (inner is CheckBox) inner.Visible = false;
                    }
                    if (!(control is Label label)) continue;
                    var linkLabel = new LinkLabel { Text = label.Text, AutoSize = true, MaximumSize = label.MaximumSize, Location = label.Location };
                    if (linkStart >= 0 && linkLength > 0 && linkStart + linkLength <= text.Length)
                    {
                        linkLabel.LinkArea = new LinkArea(linkStart, linkLength);
                    }
                    else
                    {
                        linkLabel.LinkArea = new LinkArea(0, 0);
                    }
                    linkLabel.LinkClicked += (s, e) => Process.Start(link);
                    form.Controls.Remove(label);
                    form.Controls.Add(linkLabel);
                }
                return owner == null ? form.ShowDialog() : form.ShowDialog(owner);
            }
        }
    }
}
