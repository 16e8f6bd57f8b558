/*
 * Separates enum filters on underscore-prefixed fields from a database filter and applies them in
 * memory to a DataTable instead. GetComputedFieldValuesAndExcludeThemForDBFilter removes those
 * filters from the named filter and returns their field names and values. ApplyComputedFilters
 * then turns those pairs into a row filter and replaces the table's rows with the matching ones.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using GARTARO.Filters.Core;

namespace OBVEVO.Filters.Core.Common
{
    public class FilterHelpers
    {
        public static List<Tuple<string, object>> GetComputedFieldValuesAndExcludeThemForDBFilter(NamedCustomDBFilter namedFilter)
        {
            var result = new List<Tuple<string, object>>();
            if (namedFilter.FieldFilters.Count == 0)
                return result;
            // Removal waits until the scan ends so the collection is not changed while it is being
            // enumerated.
            var forRemove = new System.Collections.ArrayList();

            foreach (var filter in namedFilter.FieldFilters)
            {
                if (filter is Filters.EnumFieldFilter enumItem)
                {
                    if (enumItem.FiltrationFieldName.StartsWith("_"))
                    {
                        result.Add(Tuple.Create<string, object>(enumItem.FiltrationFieldName, enumItem.ValueToCompareWith));
                        forRemove.Add(filter);
                    }
                }
            }

            foreach (var item in forRemove)
            {
                namedFilter.FieldFilters.Remove(item);
            }

            return result;
        }

        /// <summary>
        /// Применение фильтров вычислительных полей
        /// </summary>
        /// <param name="sourceTable"> Таблица с исходными данными об объекте АС</param>
        /// <param name="fields"> Список фильтруемых предметных полей с их значениями </param>
        public static void ApplyComputedFilters(DataTable sourceTable, List<Tuple<string, object>> fields)
        {
            if (!string.IsNullOrEmpty(sourceTable.DefaultView.RowFilter))
                sourceTable.DefaultView.RowFilter = string.Empty;
            var rowFilter = string.Empty;
            var count = 0;

            // Each value is converted to its column's type, but only int and short columns add a
            // condition. For example, ("_State", 2) and ("_Kind", 1) give "_State = 2 AND _Kind =
            // 1".
            foreach (var (FieldName, Value) in fields)
            {
                var type = sourceTable.Columns[FieldName].DataType;
                var enumValue = System.Convert.ChangeType(Value, type);

                if (type == typeof(int) || type == typeof(short))
                {
                    if (count != 0)
                        rowFilter += " AND ";

                    rowFilter += $"{FieldName} = {enumValue}";

                    ++count;
                }
            }

            // If no field is int or short, the filter is empty, Select returns every row, and the
            // table's content stays the same.
            var newVersionSource = sourceTable.Select(rowFilter);

            DataTable filteredSource = null;
            // CopyToDataTable throws on an empty sequence, so when nothing matches, filteredSource
            // stays null and the table is left empty after Clear.
            if (newVersionSource.Length != 0)
                filteredSource = newVersionSource.CopyToDataTable();

            sourceTable.Clear();

            if (filteredSource != null)
                sourceTable.Merge(filteredSource);

            sourceTable.AcceptChanges();
        }
    }
}
