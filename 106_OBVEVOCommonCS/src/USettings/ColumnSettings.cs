/*
 * Wraps one DColumnSettingsRow of the DSSettings dataset and exposes a grid column's stored layout
 * as typed properties. Getters substitute a fallback when a column is null, and setters write
 * straight into the row, so every change lands in the dataset itself. Create adds a new row keyed
 * by field and grid key and wraps it. Remove deletes the wrapped row from its table.
 * FillFromColumnSettings copies layout values from one wrapper to another.
 */
using Xceed.Grid;
namespace OBVEVO.Common.CS.USettings
{
    public class ColumnSettings
    {
        /// <summary>
        /// The row is the only state, and every property reads or writes it directly.
        /// </summary>
        internal DSSettings.DColumnSettingsRow row;
        public string Name => row.field;

        internal string GridKey
        {
            get
            {
                return row.key_grid;
            }
            set
            {
                row.key_grid = value;
            }
        }

        public string Title
        {
            get
            {
                // A null title reads as an empty string.
                return row.IstitleNull() ? "" : row.title;
            }
            set
            {
                row.title = value;
            }
        }

        public bool Visible
        {
            get
            {
                // A null visible flag reads as false.
                return !row.IsvisibleNull() && row.visible;
            }
            set
            {
                row.visible = value;
            }
        }

        public int VisibleIndex
        {
            get
            {
                // Here and for SortIndex and GroupIndex, -1 stands for a null column.
                return row.IsvisibleIndexNull() ? (-1) : row.visibleIndex;
            }
            set
            {
                row.visibleIndex = value;
            }
        }

        public int SortIndex
        {
            get
            {
                return row.IssortIndexNull() ? (-1) : row.sortIndex;
            }
            set
            {
                row.sortIndex = value;
            }
        }

        public SortDirection SortDirection
        {
            get
            {
                // The direction is stored as the member's name. A null falls back to the name of
                // SortDirection value 0. A stored string that names no member makes Enum.Parse
                // throw ArgumentException.
                return (SortDirection)System.Enum.Parse(typeof(SortDirection), row.IssortDirectionNull() ? ((SortDirection)0).ToString() : row.sortDirection);
            }
            set
            {
                row.sortDirection = value.ToString();
            }
        }

        public int GroupIndex
        {
            get
            {
                return row.IsgroupIndexNull() ? (-1) : row.groupIndex;
            }
            set
            {
                row.groupIndex = value;
            }
        }

        public string FormatSpecifer
        {
            get
            {
                return row.IsformatSpeciferNull() ? "" : row.formatSpecifer;
            }
            set
            {
                row.formatSpecifer = value;
            }
        }

        public HorizontalAlignment Aligment
        {
            get
            {
                // Stored by name like SortDirection. A null falls back to HorizontalAlignment
                // value 0, and an unknown name throws.
                return (HorizontalAlignment)System.Enum.Parse(typeof(HorizontalAlignment), row.IsaligmentNull() ? ((HorizontalAlignment)0).ToString() : row.aligment);
            }
            set
            {
                row.aligment = value.ToString();
            }
        }

        public bool ReadOnly
        {
            get
            {
                // Unlike Visible, a null read-only flag reads as true.
                return row.IscreadonlyNull() || row.creadonly;
            }
            set
            {
                row.creadonly = value;
            }
        }

        public int Width
        {
            get
            {
                // A null width reads as 0, and MinWidth below does the same.
                return row.IswidthNull() ? 0 : row.width;
            }
            set
            {
                row.width = value;
            }
        }

        public int MinWidth
        {
            get
            {
                return row.IsminwidthNull() ? 0 : row.minwidth;
            }
            set
            {
                row.minwidth = value;
            }
        }

        internal ColumnSettings(DSSettings.DColumnSettingsRow row)
        {
            this.row = row;
        }

        /// <summary>
        /// Copies every layout property except Name and GridKey, so the target keeps its own field
        /// and grid. Nulls in the source arrive as concrete values: -1 for the indices, "" for the
        /// texts, 0 for the widths, false for Visible and true for ReadOnly.
        /// </summary>
        public void FillFromColumnSettings(ColumnSettings colsettings)
        {
            Title = colsettings.Title;
            Visible = colsettings.Visible;
            VisibleIndex = colsettings.VisibleIndex;
            SortIndex = colsettings.SortIndex;
            SortDirection = colsettings.SortDirection;
            GroupIndex = colsettings.GroupIndex;
            FormatSpecifer = colsettings.FormatSpecifer;
            Aligment = colsettings.Aligment;
            ReadOnly = colsettings.ReadOnly;
            Width = colsettings.Width;
            MinWidth = colsettings.MinWidth;
        }

        /// <summary>
        /// Shows the title, so an untitled column displays as an empty string.
        /// </summary>
        public override string ToString()
        {
            return Title;
        }

        internal void Remove()
        {
            // Removes the wrapped row from the table that holds it.
            row.Table.Rows.Remove(row);
        }

        /// <summary>
        /// Only field and key_grid are set on the new row. Until the other values are assigned, the
        /// getters fall back whenever those columns are null. The row is added to DColumnSettings
        /// before it is wrapped.
        /// </summary>
        internal static ColumnSettings Create(DSSettings settings, string field, string gridKey)
        {
            DSSettings.DColumnSettingsRow dColumnSettingsRow = settings.DColumnSettings.NewDColumnSettingsRow();
            dColumnSettingsRow.field = field;
            dColumnSettingsRow.key_grid = gridKey;
            settings.DColumnSettings.AddDColumnSettingsRow(dColumnSettingsRow);
            return new ColumnSettings(dColumnSettingsRow);
        }
    }
}
