/*
 * Orders objects of type T by one public property, looked up by name through reflection, in
 * ascending or descending order. For the mail_number property, when the caller says every value is
 * an integer, values are parsed and compared as numbers instead of through the default comparer,
 * so "10" sorts after "9" rather than before it.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;

namespace BuildingData
{
    internal class PropertySortComparer<T> : IComparer<T>
    {
        private const string MailNumberPropertyName = "mail_number";

        private PropertyInfo PropInfo { get; set; }

        private ListSortDirection SortDir { get; set; }

        public bool AllMailNumberIsInt { get; set; }

        internal PropertySortComparer(string sortProperty, ListSortDirection sortDirection, bool allMailNumberIsInt)
        {
            // sortProperty must name a public property of T. Otherwise GetProperty gives null and
            // the first Compare call throws when it reads PropInfo.Name.
            PropInfo = typeof(T).GetProperty(sortProperty);
            SortDir = sortDirection;
            AllMailNumberIsInt = allMailNumberIsInt;
        }

        public int Compare(T x, T y)
        {
            if (PropInfo.Name == MailNumberPropertyName && AllMailNumberIsInt)
            {
                if (SortDir != ListSortDirection.Ascending)
                {
                    return CompareAsIntegers(y, x);
                }
                return CompareAsIntegers(x, y);
            }

            if (SortDir != ListSortDirection.Ascending)
            {
                // Descending order comes from swapping the two arguments, not from negating the
                // result.
                return Comparer.Default.Compare(PropInfo.GetValue(y, null), PropInfo.GetValue(x, null));
            }
            return Comparer.Default.Compare(PropInfo.GetValue(x, null), PropInfo.GetValue(y, null));
        }

        private int CompareAsIntegers(T first, T second)
        {
            int firstValue;
            // A null value, or one that does not parse, leaves 0, so that item sorts as if its
            // number were zero.
            int.TryParse(PropInfo.GetValue(first, null)?.ToString(), out firstValue);
            int secondValue;
            int.TryParse(PropInfo.GetValue(second, null)?.ToString(), out secondValue);
            return firstValue.CompareTo(secondValue);
        }
    }
}
