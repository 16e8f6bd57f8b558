/*
 * Holds an ordered list of filter items together with the spec collection they come from, and
 * turns the list into a description, a WHERE clause joined with and, and the SQL parameters. Items
 * are numbered by list position in both the WHERE text and the parameters, so calling
 * PrepareWhereCondition without a start position and then PrepareParameters on the same list
 * yields matching names. It also gathers the tables the items need, checks them against a table
 * map and counts items whose IsFilled flag is false.
 */
using System;
using System.Text;
using System.Collections;
using System.Data.SqlClient;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	public class CustomDBFilter
	{
		public System.Collections.ArrayList FieldFilters = new System.Collections.ArrayList();

		private FilterItemsSpecs _FieldSpecificators;

		public FilterItemsSpecs FieldSpecificators
		{
			get { return _FieldSpecificators; }
		}

		public CustomDBFilter(CustomDBFilter baseFilter)
			: this(baseFilter.FieldSpecificators)
		{
			// ArrayList.Clone copies the list only; the new filter holds the same item objects, so
			// changing an item changes it in both filters.
			this.FieldFilters = (ArrayList)baseFilter.FieldFilters.Clone();
		}

		public CustomDBFilter(FilterItemsSpecs _FieldSpecificators)
		{
			this._FieldSpecificators = _FieldSpecificators;
		}

		public void PrepareDescription(StringBuilder text)
		{
			// Each entry is the item title, a space and the item's own description; the
			// Delimitator bound to the same builder is asked for its "; " separator before each
			// entry.
			Delimitator delimitator = new Delimitator(text, "; ");
			foreach(IFilterItem item in FieldFilters)
			{
				delimitator.SafeAppendDelimiter();
				text.Append(item.Title).Append(" ");
				item.PrepareDescription(text);
			}
		}

		public void PrepareWhereCondition(ITableD table, StringBuilder text)
		{
			PrepareWhereCondition(table, text, 0);
		}

		public void PrepareWhereCondition(ITableD table, StringBuilder text, int start_pos)
		{
			Delimitator delimitator = new Delimitator(text, " and ");
			int number = start_pos;
			foreach(IFilterItem item in FieldFilters)
			{
				delimitator.SafeAppendDelimiter();
				// The number is taken before the increment, so three items from start 0 get 0, 1
				// and 2, and from start 5 get 5, 6 and 7; table_number -1 keeps plain table names.
				item.PrepareWhereCondition(number++, text, table, -1);
			}
		}

		/// <summary>
		/// Adds simple items first and ISubFilterItem items after; each item keeps the number of
		/// its position in the list, matching the WHERE text, which numbers items in list order.
		/// </summary>
		public void PrepareParameters(ITableD table, ArrayList parameters)
		{
			int number = 0;
			foreach(IFilterItem item in FieldFilters)
			{
				if (!(typeof(ISubFilterItem).IsAssignableFrom(item.GetType())))
					item.PrepareParameters(number, parameters);
				number++;
			}
			number = 0;
			foreach (IFilterItem item in FieldFilters)
			{
				if (typeof(ISubFilterItem).IsAssignableFrom(item.GetType()))
					item.PrepareParameters(number, parameters);
				number++;
			}
		}
		public void PrepareParameters(ITableD table, Hashtable parameters)
		{
			int number = 0;
			foreach(IFilterItem item in FieldFilters)
			{
				if (!(typeof(ISubFilterItem).IsAssignableFrom(item.GetType())))
					item.PrepareParameters(number, parameters);
				number++;
			}
			number = 0;
			foreach (IFilterItem item in FieldFilters)
			{
				if (typeof(ISubFilterItem).IsAssignableFrom(item.GetType()))
					item.PrepareParameters(number, parameters);
				number++;
			}
		}

		/// <summary>
		/// True for an empty filter; otherwise every table name collected from the items must be
		/// found by table.ContainTable, and the first missing one returns false.
		/// </summary>
		public bool IsOkFor(ITableD table)
		{
			foreach(string name in GetTables().Keys)
			{
				if (!table.ContainTable(name)) return false;
			}
			return true;
		}


		public Hashtable GetTables()
		{
			Hashtable retVal = new Hashtable();
			foreach(IFilterItem item in FieldFilters)
				item.GetMandatoryTables(retVal);
			return retVal;
		}

        public static bool CompareFilters(CustomDBFilter filter1, CustomDBFilter filter2)
        {
            if (filter1 == null || filter2 == null)
                return false;

            if (filter1.FieldFilters != filter2.FieldFilters)
                return false;

            if (filter1.FieldSpecificators != filter2.FieldSpecificators)
                return false;

            return true;
        }

        
        public bool IsCustomItemExist
        {
            get
            {
                // Each list entry must be a CustomFilterItem, since the foreach casts it; the
                // first item with IsFilled false returns true.
                foreach (CustomFilterItem item in this.FieldFilters)
                {
                    if (!item.IsFilled)
                        return true;
                };
                return false;
            }
        }

        

        public int CustomItemCount
        {
            get
            {
                // Counts the same items that IsCustomItemExist looks for, so the count is above
                // zero exactly when that property is true.
                int intRes = 0;
                foreach (CustomFilterItem item in this.FieldFilters)
                {
                    if (!item.IsFilled)
                        intRes++;
                };
                return intRes;
            }
        }


        public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) 
        {
            info.AddValue("FieldFilters", this.FieldFilters);
            info.AddValue("_FieldSpecificators", this._FieldSpecificators);
         }

        protected CustomDBFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) 
        {
            this.FieldFilters = (System.Collections.ArrayList)info.GetValue("FieldFilters", typeof(OBVEVO.Common.CS.DataMap.UFieldD));
            this._FieldSpecificators = (FilterItemsSpecs)info.GetValue("_FieldSpecificators", typeof(OBVEVO.Common.CS.DataMap.UFieldD));

        }

	}
}
