/*
 * A binding list that supports sorting on request, for example by a bound grid column. It sorts
 * its backing list in place with PropertySortComparer. The AllMailNumberIsInteger flag is handed
 * to each new comparer so the mail_number property can be ordered as numbers. After a sort the
 * list raises a Reset change so bound controls redraw every row.
 */
using System.Collections.Generic;
using System.ComponentModel;
using BuildingData;

namespace GARTARO.Data.CS.Mails.Models
{
    public class MailOutSortableBindingList<T> : BindingList<T>
    {
        #region Конструкторы
		
        /// <summary>
        /// The collection must also implement IList&lt;T&gt;, or the cast throws.
        /// </summary>
        public MailOutSortableBindingList(ICollection<T> list)
            : base((IList<T>)list)
        { }

        public MailOutSortableBindingList()
            : base()
        { }

		#endregion
		
		#region Свойства

        private bool IsSorted { get; set; }

        private ListSortDirection SortDirection { get; set; }

        private PropertyDescriptor SortProperty { get; set; }

        public bool AllMailNumberIsInteger { get; set; } = false;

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
                return this.SortDirection;
            }
        }

        protected override PropertyDescriptor SortPropertyCore
        {
            get
            {
                return this.SortProperty;
            }
        }

        protected override bool IsSortedCore
        {
            get
            {
                return this.IsSorted;
            }
        }

		#endregion
		
		#region Методы

        protected override void RemoveSortCore()
        {
            // Clearing the flag does not restore the earlier order; the items stay as they were
            // last sorted.
            this.IsSorted = false;
        }

        protected override void ApplySortCore(PropertyDescriptor PDsc, ListSortDirection Direction)
        {
            // Sorting needs the backing store to be a List<T>. With any other IList<T> nothing is
            // reordered and the list reports itself unsorted, yet listeners still get the Reset
            // below.
            List<T> bigList = this.Items as List<T>;
            if (bigList == null)
            {
                this.IsSorted = false;
            }
            else
            {
                var propCompare = new PropertySortComparer<T>((PDsc.Name), Direction, this.AllMailNumberIsInteger);
                bigList.Sort(propCompare);
                this.IsSorted = true;
                this.SortDirection = Direction;
                this.SortProperty = PDsc;
            }

            // A Reset with index -1 tells bound controls that the whole list may have changed.
            this.OnListChanged(new ListChangedEventArgs(ListChangedType.Reset, -1));
        }

		#endregion
    }
}
