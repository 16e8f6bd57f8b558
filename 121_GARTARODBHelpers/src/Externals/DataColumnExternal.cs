/*
 * Extension helpers over DataColumn: a name lookup in a column array, and a size value to send to
 * the database.
 */
using System.Data;

namespace GARTARO.DBHelpers.Externals
{
    internal static class DataColumnExternal
    {
        public static bool ContainsName(this DataColumn[] dataColumns, string columnName)
        {
            if (dataColumns == null)
            {
                return false;
            }

            foreach(var col in dataColumns)
            {
                // The match is ordinal and case-sensitive. Null columns are skipped, and a null or
                // empty name never matches, so searching for "" returns false.
                if (col != null && !string.IsNullOrEmpty(col.ColumnName) && col.ColumnName == columnName)
                {
                    return true;
                }
            }

            return false;
        }

        public static int GetSizeForDB(this DataColumn column)
        {
            // DataColumn.MaxLength is -1 when no limit is set, so that case gives 0.
            if (column.MaxLength <= 0) return 0;
            return column.MaxLength;
        }
    }
}
