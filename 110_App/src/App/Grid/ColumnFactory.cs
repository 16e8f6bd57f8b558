/*
 * Provides static helpers that build read-only DataGrid table styles and columns. CreateTableStyle
 * registers a style with the grid. AddBoolColumn and AddTextColumn configure a column, add it to
 * the given style and return it so callers can adjust it further. Both column helpers set the
 * string table's empty text as null text and mark the column read-only.
 */
using System.Windows.Forms;

namespace App.Grid {
    public sealed class ColumnFactory {
        /// <summary>
        /// Links the style to the grid in two ways, through its DataGrid property and by adding it
        /// to grid.TableStyles; the mapping name must match the bound list's name for the style to
        /// apply.
        /// </summary>
        public static DataGridTableStyle CreateTableStyle(DataGrid grid, string mappingName) {
            DataGridTableStyle tableStyle = new DataGridTableStyle();
            tableStyle.MappingName = mappingName;
            tableStyle.DataGrid = grid;
            tableStyle.ReadOnly = true;
            grid.TableStyles.Add(tableStyle);
            return tableStyle;
        }

        /// <summary>
        /// trueValue and falseValue are the data values that display as checked and unchecked.
        /// </summary>
        public static BoolColumn AddBoolColumn(DataGridTableStyle tableStyle, string headerText, string mappingName, int width, object trueValue, object falseValue) {
            BoolColumn column = new BoolColumn();
            column.TrueValue = trueValue;
            column.FalseValue = falseValue;
            column.HeaderText = headerText;
            column.MappingName = mappingName;
            column.NullText = App.Resources.StringTable.EmptyText();
            column.Width = width;
            column.ReadOnly = true;
            tableStyle.GridColumnStyles.Add(column);
            return column;
        }

        public static TextColumn AddTextColumn(DataGridTableStyle tableStyle, string headerText, string mappingName, int width, ColumnFormat columnFormat) {
            TextColumn column = new TextColumn();
            string format = string.Empty;
            System.Windows.Forms.HorizontalAlignment alignment = System.Windows.Forms.HorizontalAlignment.Left;
            // Format and alignment are chosen only for positive widths; a width of zero or less
            // keeps an empty format and left alignment.
            if (width > 0) {
                // ColumnFormat.CenterAligned has no case here, so it also ends up with an empty
                // format and left alignment. CenterAlignedDefault and RightAlignedAlternate share
                // the primary format string and differ only in alignment.
                switch (columnFormat) {
                    case ColumnFormat.CenterAlignedDefault: {
                        format = App.Resources.StringTable.PrimaryColumnFormat();
                        alignment = System.Windows.Forms.HorizontalAlignment.Center;
                        break;
                    }
                    case ColumnFormat.RightAligned: {
                        format = App.Resources.StringTable.SecondaryColumnFormat();
                        alignment = System.Windows.Forms.HorizontalAlignment.Right;
                        break;
                    }
                    case ColumnFormat.RightAlignedAlternate: {
                        format = App.Resources.StringTable.PrimaryColumnFormat();
                        alignment = System.Windows.Forms.HorizontalAlignment.Right;
                        break;
                    }
                    case ColumnFormat.RightAlignedDefault: {
                        format = App.Resources.StringTable.TertiaryColumnFormat();
                        alignment = System.Windows.Forms.HorizontalAlignment.Right;
                        break;
                    }
                }
            }
            column.Format = format;
            column.FormatInfo = null;
            column.Alignment = alignment;
            column.HeaderText = headerText;
            column.MappingName = mappingName;
            column.NullText = App.Resources.StringTable.EmptyText();
            column.Width = width;
            column.ReadOnly = true;
            tableStyle.GridColumnStyles.Add(column);
            return column;
        }

        /// <summary>
        /// The private constructor leaves the class usable only through its static methods.
        /// </summary>
        private ColumnFactory() {
        }

        public enum ColumnFormat {
            CenterAligned = 0,
            CenterAlignedDefault = 1,
            RightAligned = 2,
            RightAlignedDefault = 3,
            RightAlignedAlternate = 4,
        }
    }
}
