using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Massa
{
    /// <summary>
    /// Lays the editor panels out as rows: a caption on the left, the field on the right, each
    /// row below the last one.
    /// </summary>
    internal static class PanelRows
    {
        internal static T Add<T>(Control panel, string caption, T field, int width = 300) where T : Control
        {
            int top = panel.Controls.Count == 0 ? 8 : panel.Controls.Cast<Control>().Max(c => c.Bottom) + 4;
            panel.Controls.Add(new Label { Text = caption, Location = new Point(8, top + 3), AutoSize = true });
            field.Location = new Point(170, top);
            field.Width = width;
            panel.Controls.Add(field);
            return field;
        }

        internal static TextBox AddText(Control panel, string caption, int width = 300)
        {
            return Add(panel, caption, new TextBox(), width);
        }

        internal static ComboBox AddCombo(Control panel, string caption)
        {
            return Add(panel, caption, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
        }

        /// <summary>A read-only field with a "Выбрать..." link beside it that runs the choice.</summary>
        internal static TextBox AddChoice(Control panel, string caption, System.EventHandler choose)
        {
            TextBox field = Add(panel, caption, new TextBox { ReadOnly = true }, 220);
            LinkLabel link = new LinkLabel { Text = "Выбрать...", AutoSize = true, Location = new Point(field.Right + 6, field.Top + 3) };
            link.Click += choose;
            panel.Controls.Add(link);
            return field;
        }

        /// <summary>The item of the list that is the value, or has its id or name; else null.</summary>
        internal static object Find(ComboBox list, object value)
        {
            if (value == null) return null;
            if (list.Items.Contains(value)) return value;
            UIParameter wanted = value as UIParameter;
            string name = wanted != null ? wanted.Name : value.ToString();
            return list.Items.OfType<UIParameter>().FirstOrDefault(p =>
                (wanted != null && wanted.Id != null && Equals(p.Id, wanted.Id)) || (name != null && p.Name != null && p.Name.Trim() == name.Trim()));
        }
    }
}
