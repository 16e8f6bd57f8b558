/*
 * Gives a BindingList sorting requested through IBindingList.ApplySort. ApplySortCore sorts the
 * wrapped list in place with a PropertyComparer built from the property name, the direction and
 * the sortingEnabled switch, then raises a Reset. PropertyComparer reads the property by
 * reflection and compares the values with Comparer.Default. The one exception is the property
 * named by abA(), which is compared as long numbers when the switch is on.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Collections.Generic;
using System.Reflection;
using App.Resources;

namespace App.Audit
{
    public class SortableBindingList<T> : BindingList<T>
    {
        #region Fields

        private bool isSorted = false;
        private ListSortDirection sortDirection;
        private PropertyDescriptor sortProperty;
        /// <summary>
        /// Passed on as the numeric switch of each new comparer; it does not turn sorting itself on
        /// or off, since SupportsSortingCore is always true.
        /// </summary>
        private bool sortingEnabled;

        #endregion Fields

        #region Props

        protected override bool SupportsSortingCore
        {
            get
            {
                return true;
            }
        }

        protected override ListSortDirection SortDirectionCore
        {
            get
            {
                return sortDirection;
            }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get
            {
                return sortProperty;
            }
        }

        protected override bool IsSortedCore
        {
            get
            {
                return isSorted;
            }
        }

        public bool GetSortingEnabled()
        {
            return sortingEnabled;
        }

        public void SetSortingEnabled(bool value)
        {
            sortingEnabled = value;
        }

        #endregion Props

        #region Constructors

        /// <summary>
        /// The collection must implement IList&lt;T&gt;, or the cast throws; the BindingList then
        /// works over that list, so sorting happens only when it is a List&lt;T&gt;.
        /// </summary>
        public SortableBindingList(ICollection<T> items) : base((IList<T>)items) { }
        public SortableBindingList() { }

        #endregion Constructors

        #region Overrides
        protected override void RemoveSortCore()
        {
            isSorted = false;
        }

        protected override void ApplySortCore(PropertyDescriptor property, ListSortDirection direction)
        {
            // Items is the underlying list; an IList<T> that is not a List<T> leaves the order
            // unchanged and only marks the list unsorted.
            List<T> items = Items as List<T>;

            if(items == null)
                isSorted = false;
            else
            {
                PropertyComparer<T> comparer = new PropertyComparer<T>(property.Name, direction, GetSortingEnabled());
                items.Sort(comparer);
                isSorted = true;
                sortDirection = direction;
                sortProperty = property;
            }
            // Reset is raised in both branches, telling bound controls to reread the whole list.
            OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

        #endregion Overrides
    }

    internal class PropertyComparer<T> : IComparer<T>
    {
        #region Fields

        private PropertyInfo property;
        private ListSortDirection direction;
        private bool numericMailSort;

        #endregion Fields

        #region Props

        private PropertyInfo Property
        {
            get
            {
                return property;
            }
            set
            {
                property = value;
            }
        }

        private ListSortDirection Direction
        {
            get
            {
                return direction;
            }
            set
            {
                direction = value;
            }
        }

        public bool GetNumericMailSort()
        {
            return numericMailSort;
        }

        public void SetNumericMailSort(bool value)
        {
            numericMailSort = value;
        }

        #endregion Props

        #region Constructors

        //Здесь необходимо передавать значение objProperty в виде строки.
        //Т.к. различные датагриды будут использовать свои классы.
        internal PropertyComparer(string propertyName, ListSortDirection sortDirection, bool numericSort)
        {
            // propertyName must name a public property of T; for any other name Property is null
            // and Compare fails on its first call.
            Property = typeof(T).GetProperty(propertyName);
            Direction = sortDirection;
            SetNumericMailSort(numericSort);
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        /// Descending order is produced by swapping the arguments, not by negating the result.
        /// Comparer.Default needs IComparable values, puts null before any value and throws
        /// ArgumentException on mismatched types.
        /// </summary>
        public int Compare(T x, T y)
        {
            //номера почтовых отправлений сравниваются как числа
            if(Property.Name == StringTable.abA() && GetNumericMailSort())
            {
                if(Direction == ListSortDirection.Descending)
                    return CompareAsNumbers(y, x);
                else
                    return CompareAsNumbers(x, y);
            }
            else
            {
                if(Direction == ListSortDirection.Descending)
                    return Comparer.Default.Compare(Property.GetValue(y, null), Property.GetValue(x, null));
                else
                    return Comparer.Default.Compare(Property.GetValue(x, null), Property.GetValue(y, null));
            }
        }

        /// <summary>
        /// A null value or one that is not a whole number parses as 0. Ascending, "12", "x" and "3"
        /// therefore sort as "x" (0), "3", "12", where text order would give "12", "3", "x".
        /// </summary>
        private int CompareAsNumbers(T x, T y)
        {
            long.TryParse(Property.GetValue(x, null)?.ToString(), out long first);
            long.TryParse(Property.GetValue(y, null)?.ToString(), out long second);

            return first.CompareTo(second);
        }

        #endregion Public methods
    }
}
