/*
 * Builds one report row element, which is either a group header carrying only its title or a data
 * row. Applied to a GridSnapshot, a data row emits one TypedField per visible column, in
 * visible-index order. For each cell it picks a type code from the column's format specifier and
 * turns the value into text. Dates, booleans and DBNull get special handling, and one field takes
 * its text from another column of the underlying data row. A header row has no DataRow, so
 * applying it adds no fields.
 */
using System;
using System.Runtime.CompilerServices;
using Xceed.Grid;
using App.Elements;
using App.Grid;
using App.Adapters;
using App.Appointments;
using App.Core2;
using App.Resources;

namespace App.Builders
{
    internal class RowRecord : ContainerElement
    {
        protected DataRow Row;
        [Element("is_grouped", "0")]
        internal XmlFieldElement IsGroupedAttribute;
        [Element("group_header", "[ЗАГОЛОВОК]")]
        internal XmlFieldElement GroupHeaderAttribute;
        public RowRecord(DataRow row)
            : base(StringTable.Kq(), ToggleState.Off, StringTable.Eoj()) {
            Row = row;
        }
        /// <summary>
        /// Leaves Row null, which makes ApplyValue skip the per-cell loop.
        /// </summary>
        public RowRecord(string header)
            : base(StringTable.Kq(), ToggleState.Off, StringTable.Eoj()) {
            IsGroupedAttribute.SetData(StringTable.aGo());
            GroupHeaderAttribute.SetData(header);
        }
        protected override void ApplyValue(object target) {
            if (target is GridSnapshot && Row != null) {
                GridSnapshot snapshot = target as GridSnapshot;
                var rows = ((System.Data.DataTable)snapshot.Grid.DataSource).Rows;
                for (int columnIndex = 0; columnIndex < snapshot.VisibleColumns.Count; columnIndex++) {
                    Column column = (Column)snapshot.VisibleColumns.GetByIndex(columnIndex);
                    // Cells are found by the column's grid Index while the loop follows
                    // VisibleIndex, so a moved column still reads its own cell.
                    Cell cell = Row.Cells[column.Index];
                    // A null cell value keeps these defaults: empty text and the default type.
                    string text = string.Empty;
                    string type = StringTable.EoK();
                    if (cell.Value != null) {
                        // For this field the text comes from the abA column of the bound row,
                        // reached through a DataRowView or directly as a DataRow. If neither
                        // matches or the column is missing, the text stays empty and the type
                        // stays at its default.
                        if (cell.FieldName == StringTable.aba()) {
                            object source = Row.SourceObject;
                            System.Data.DataRow dataRow = source is System.Data.DataRowView ? ((System.Data.DataRowView)source).Row : source as System.Data.DataRow;
                            if (dataRow != null && dataRow.Table.Columns.Contains(StringTable.abA())) {
                                text = dataRow[StringTable.abA()].ToString();
                            }
                        }
                        else {
                            string format = column.FormatSpecifier;
                            switch (format) {
                                // A null or unmatched format specifier matches no case and keeps
                                // the default type.
                                case var _ when format == StringTable.lB() || format == StringTable.la(): {
                                        type = StringTable.Eok();
                                        break;
                                    }
                                case var _ when format == StringTable.lA() || format == StringTable.CachedString943(): {
                                        type = StringTable.bLq();
                                        break;
                                    }
                            }
                            if (cell.Value is System.DateTime) {
                                System.DateTime date = (System.DateTime)cell.Value;
                                // DateTime.MinValue counts as no date and gets StringTable.ao()
                                // instead of formatted text.
                                if (date > System.DateTime.MinValue) {
                                    text = string.Format(StringTable.EoL(), date);
                                }
                                else {
                                    text = StringTable.ao();
                                }
                            }
                            else if (cell.Value is Boolean) {
                                text = (Boolean)cell.Value ? StringTable.lf() : StringTable.le();
                            }
                            else if (cell.Value is System.DBNull) {
                                text = StringTable.ao();
                            }
                            else {
                                text = cell.Value.ToString();
                            }
                        }
                    }
                    // The type goes first and the text second. One field per visible column keeps
                    // every data row the same length as the column list.
                    Merge(new TypedField(type, text));
                }
            }
        }
    }
}
