// Stand-in for Xceed.Grid (Xceed Grid for WinForms, commercial): the cell editors, WinForms controls
// the grid places over the edited cell.
using System;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Windows.Forms;

namespace Xceed.Grid.Editors
{
    /// <summary>Edits a cell as text; the text is turned into the column's data type when the edit ends.</summary>
    public class GridTextBox : TextBox, ICellEditor
    {
        public GridTextBox()
        {
            BorderStyle = BorderStyle.FixedSingle;
            Visible = false;
        }

        public bool InPlace => true;

        Control ICellEditor.Control => this;

        public void Activate(Cell cell)
        {
            Font = cell.Font;
            Text = cell.GetTextToPaint();
            SelectAll();
        }

        public object GetValue(Cell cell) => ParseCellText(cell, Text);

        /// <summary>Text made into the column's type (or the current value's); empty text gives no value.</summary>
        internal static object ParseCellText(Cell cell, string text)
        {
            object old = cell.Value;
            Type type = cell.ParentColumn?.DataType;
            if (type == null || type == typeof(object)) type = old != null && !(old is DBNull) ? old.GetType() : typeof(string);
            type = Nullable.GetUnderlyingType(type) ?? type;
            if (type == typeof(string)) return text;
            if (string.IsNullOrWhiteSpace(text))
                return (cell.ParentRow as DataRow)?.SourceObject is DataRowView ? (object)DBNull.Value : null;
            IFormatProvider provider = cell.FormatProvider ?? CultureInfo.CurrentCulture;
            if (type == typeof(DateTime)) return DateTime.Parse(text, provider);
            if (typeof(IConvertible).IsAssignableFrom(type) && !type.IsEnum) return Convert.ChangeType(text, type, provider);
            return TypeDescriptor.GetConverter(type).ConvertFromString(null, provider as CultureInfo ?? CultureInfo.CurrentCulture, text);
        }
    }

    /// <summary>Edits a Boolean cell with a check box.</summary>
    public class GridCheckBox : CheckBox, ICellEditor
    {
        public GridCheckBox()
        {
            Visible = false;
            CheckAlign = System.Drawing.ContentAlignment.MiddleCenter;
        }

        public bool InPlace => true;

        Control ICellEditor.Control => this;

        public void Activate(Cell cell)
        {
            BackColor = cell.GetBackColorToPaint();
            Checked = cell.Value is bool b && !b ? true : !(cell.Value is bool);
        }

        public object GetValue(Cell cell) => Checked;
    }
}
