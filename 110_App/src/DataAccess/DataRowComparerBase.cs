/*
 * Compares two DataRows column by column in the given order and returns the first nonzero result.
 * DBNull is turned into null, so Comparer.Default places missing values before any value and
 * treats two missing values as equal. An empty column list yields 0.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;

namespace DataAccess
{
    public class DataRowComparerBase
    {
        protected int CompareByColumns(DataRow left, DataRow right, string[] columns)
        {
            int result = 0;
            foreach (string text in columns)
            {
                result = CompareByColumn(left, right, text);
                if (!result.Equals(0))
                {
                    break;
                }
            }

            return result;
        }

        protected int CompareByColumn(DataRow left, DataRow right, string column)
        {
            object value = left[column];
            if (value is DBNull)
            {
                value = null;
            }

            object value2 = right[column];
            if (value2 is DBNull)
            {
                value2 = null;
            }

            return Comparer.Default.Compare(value, value2);
        }
    }
}
