/*
 * Turns a GridSnapshot into a tree of report elements. ReportLayout writes the page orientation
 * and adds one ColumnRecord per visible column. It then adds RowRecord children, either by walking
 * the grid's groups depth-first or, when there are no groups, one for each sorted data row.
 * Columns are merged before any row, so the column list comes ahead of the rows. Column widths are
 * rescaled to share a fixed page width of 738 in proportion to their grid widths. A ColumnRecord
 * keeps its Column and fills in title and alignment only when applied to a GridSnapshot.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections;
using Xceed.Grid;
using App.Elements;
using App.Grid;
using App.Adapters;
using App.Appointments;
using App.Core2;
using App.Resources;

namespace App.Builders
{
    internal class ColumnRecord : ContainerElement
    {
        protected Column Column;
        [Element("width", "40")]
        internal XmlFieldElement WidthAttribute;
        [Element("align", "left")]
        internal XmlFieldElement AlignAttribute;
        [Element("title", "[ЗАГОЛОВОК]")]
        internal XmlFieldElement TitleAttribute;
        /// <summary>
        /// The width arrives already rounded by AddColumns, so a width of 184 is stored as the text
        /// 184 with no fraction.
        /// </summary>
        public ColumnRecord(Column column, double width)
            : base(StringTable.Eol(), ToggleState.Off, StringTable.EoM()) {
            Column = column;
            WidthAttribute.SetData(width.ToString());
        }
        protected override void ApplyValue(object target) {
            if (target is GridSnapshot) {
                TitleAttribute.SetData(Column.Title);
                // Only the three listed alignments set AlignAttribute; any other value leaves it
                // as it was.
                switch (Column.HorizontalAlignment) {
                    case HorizontalAlignment.Left: {
                            AlignAttribute.SetData(StringTable.BpS());
                            break;
                        }
                    case HorizontalAlignment.Right: {
                            AlignAttribute.SetData(StringTable.Eom());
                            break;
                        }
                    case HorizontalAlignment.Center: {
                            AlignAttribute.SetData(StringTable.Bps());
                            break;
                        }
                }
            }
        }
    }
    public class ReportLayout : ContainerElement
    {
        private const double PageWidth = 738;
        [Element("orientation", "landscape")]
        internal XmlFieldElement OrientationAttribute;

        public ReportLayout()
            : base(StringTable.Bsw(), ToggleState.Off, StringTable.EoN()) {
        }
        protected override void ApplyValue(object target) {
            if (target == null) { return; }
            if (target is GridSnapshot) {
                GridSnapshot snapshot = target as GridSnapshot;
                OrientationAttribute.SetData(snapshot.IsLandscape ? StringTable.EoO() : StringTable.Eon());
                AddColumns(snapshot.VisibleColumns);
                if (snapshot.Grid.Groups.Count > 0) {
                    foreach (Group group in snapshot.Grid.Groups) {
                        AddGroup(group);
                    }
                }
                else {
                    foreach (DataRow row in snapshot.Grid.GetSortedDataRows(false)) {
                        Merge(new RowRecord(row));
                    }
                }
            }
        }
        /// <summary>
        /// Columns of width 100 and 300 give a total of 400. Then 738*100/400 = 184.5 and
        /// 738*300/400 = 553.5, which Math.Round (round half to even) turns into 184 and 554,
        /// summing to 738. Iteration follows the SortedList keys, which are visible indexes.
        /// </summary>
        private void AddColumns(SortedList columns) {
            int totalWidth = 0;
            for (int index = 0; index < columns.Count; index++) {
                totalWidth = totalWidth + ((Column)columns.GetByIndex(index)).Width;
            }
            for (int index = 0; index < columns.Count; index++) {
                Column column = ((Column)columns.GetByIndex(index));
                Merge(new ColumnRecord(column, System.Math.Round(PageWidth * ((Column)columns.GetByIndex(index)).Width / totalWidth)));
            }
        }
        private void AddGroup(Group group) {
            // Nested group headers are indented by eight non-breaking spaces per level, so level 2
            // gets 16; level 0 starts from StringTable.ao().
            string title = group.Level > 0 ? new string('\u00A0', 8 * group.Level) : StringTable.ao();
            // The first header row must be a GroupManagerRow, or the cast throws
            // InvalidCastException.
            title = title + ((GroupManagerRow)group.HeaderRows[0]).Title;
            Merge(new RowRecord(title));
            // A group's header row is added before its subgroups, and data rows are added only at
            // leaf groups.
            if (group.Groups.Count > 0) {
                foreach (Group child in group.Groups) {
                    AddGroup(child);
                }
            }
            else {
                foreach (DataRow row in group.GetSortedDataRows(false)) {
                    Merge(new RowRecord(row));
                }
            }
        }
    }
}
