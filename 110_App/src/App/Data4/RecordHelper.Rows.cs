using System;
using System.Data;
using App.Resources;

namespace App.Data4
{
    static partial class RecordHelper
    {
        public static string GetRowString(DataRow aRow, string aColumn, ValueKind aKind = ValueKind.Text)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return null;
            if (aRow.IsNull(aColumn))
                return string.Empty;

            switch (aKind)
            {
                case ValueKind.Int32:
                case ValueKind.Int64:
                    return Convert.ToString(aRow[aColumn]);
                case ValueKind.Double:
                    return Convert.ToDouble(aRow[aColumn]).ToString();
                case ValueKind.Money:
                    return Convert.ToDouble(aRow[aColumn]).ToString(StringTable.MoneyFormat());
                case ValueKind.Date:
                    return Convert.ToDateTime(aRow[aColumn]).ToShortDateString();
                case ValueKind.Text:
                case ValueKind.Boolean:
                    return Convert.ToString(aRow[aColumn]);
                case ValueKind.Number:
                    return Convert.ToDouble(aRow[aColumn]).ToString(StringTable.NumberFormat());
                case ValueKind.DateTime:
                    return Convert.ToDateTime(aRow[aColumn]).ToString(StringTable.DateTimeFormat());
            }
            return null;
        }

        public static long GetRowLong(DataRow aRow, string aColumn, long aDefault = 0L)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return 0L;
            if (aRow.IsNull(aColumn))
                return aDefault;
            return Convert.ToInt64(aRow[aColumn]);
        }

        public static DateTime GetRowDate(DataRow aRow, string aColumn)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty)
                return DateTime.MinValue;
            if (aRow.IsNull(aColumn))
                return DateTime.MinValue;
            return Convert.ToDateTime(aRow[aColumn]);
        }

        public static Guid GetRowGuid(DataRow aRow, string aColumn)
        {
            if (aRow == null || aColumn == null || aColumn == string.Empty || aRow.IsNull(aColumn))
                return Guid.Empty;

            object value = aRow[aColumn];
            return value == null ? default(Guid) : (Guid)value;
        }

        /// <summary>
        ///     Тип значения поля строки таблицы.
        /// </summary>
        public enum ValueKind : int
        {
            Int32 = 0,

            Int64 = 1,

            Double = 2,

            Money = 3,

            Date = 4,

            Text = 5,

            Boolean = 6,

            Number = 7,

            DateTime = 8,

            Guid = 9,

            Decimal = 10,

            Int16 = 11
        }
    }
}
