/*
 * Provides typed list containers on top of CollectionBase. DatedValue pairs a date with a double,
 * NamedValue pairs a label with a double, and DatedValueCollection and NamedValueCollection store
 * them. Each collection overrides the CollectionBase validation hooks so that only its own item
 * type can be added, inserted, set or removed, and null is refused as well. That is why the
 * indexers and the aggregate properties cast every element without further checks. Maximum,
 * Minimum and Total rescan the whole list on each read, because nothing is cached.
 */
using System;
using System.Collections;
using App.Resources;

namespace Reports
{
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public sealed class DatedValueCollection : CollectionBase
    {
        public DatedValueCollection()
        {
        }

        /// <summary>
        /// The cast back to DatedValue cannot fail, because validation admits no other type. An
        /// out-of-range ix throws from the underlying list.
        /// </summary>
        public DatedValue this[int ix]
        {
            get
            {
                return (DatedValue)this.List[ix];
            }
            set
            {
                List[ix] = value;
            }
        }

        /// <summary>
        /// Finds the largest Value in one linear scan that starts from Double.MinValue, so an empty
        /// collection returns Double.MinValue instead of throwing. Example: values 3, -1 and 7 give
        /// 7.
        /// </summary>
        public double Maximum
        {
            get
            {
                double result = Double.MinValue;
                foreach (DatedValue de in List)
                {
                    if (de.Value > result) result = de.Value;
                }
                return result;
            }
        }

        /// <summary>
        /// Mirror of Maximum, starting from Double.MaxValue, which is also the result for an empty
        /// collection. Example: values 3, -1 and 7 give -1. A NaN value never wins, because every
        /// comparison with NaN is false.
        /// </summary>
        public double Minimum
        {
            get
            {
                double result = Double.MaxValue;
                foreach (DatedValue de in List)
                {
                    if (de.Value < result) result = de.Value;
                }
                return result;
            }
        }

        /// <summary>
        /// Returns the index where the item was appended. A null or foreign object raises
        /// ArgumentException before anything is stored.
        /// </summary>
        public int Add(DatedValue ITEM)
        {
            return List.Add(ITEM);
        }

        /// <summary>
        /// Wraps dt and dd in a new DatedValue, appends it and returns its index.
        /// </summary>
        public int AddValue(System.DateTime dt, double dd)
        {
            return List.Add(new DatedValue(dt, dd));
        }

        public int IndexOf(DatedValue ITEM)
        {
            return List.IndexOf(ITEM);
        }

        public void Insert(int dI, DatedValue ITEM)
        {
            List.Insert(dI, ITEM);
        }

        public void Remove(DatedValue ITEM)
        {
            List.Remove(ITEM);
        }

        public void Reset()
        {
        }


        protected override void OnInsert(int index, Object value)
        {
            if (!(value is DatedValue))	// Проверка на недопустимые типы объектов (отсекает чужие типы)
                throw new ArgumentException(StringTable.bNm(), StringTable.Oi());
        }

        protected override void OnRemove(int index, Object value)
        {
            if (!(value is DatedValue))
                throw new ArgumentException(StringTable.bNm(), StringTable.Oi());
        }

        protected override void OnSet(int index, Object oldValue, Object newValue)
        {
            if (!(newValue is DatedValue))
                throw new ArgumentException(StringTable.bNN(), StringTable.auC());
        }

        /// <summary>
        /// CollectionBase runs this check first on every add, insert, set and remove. The test
        /// `value is DatedValue` is false for null, so null items are rejected here too.
        /// </summary>
        protected override void OnValidate(Object value)
        {
            if (!(value is DatedValue))
                throw new ArgumentException(StringTable.bNm());
        }
    }

    /// <summary>
    /// Label and number pair. The parameterless constructor gives String.Empty and 0.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public sealed class NamedValue
    {
        public String Label;
        public double Value;

        public NamedValue()
        {
            this.Label = String.Empty;
            this.Value = 0;
        }

        public NamedValue(String surname, double sum)
        {
            this.Label = String.Empty;
            this.Value = 0;
            this.Label = surname;
            this.Value = sum;
        }

		/// <summary>
		/// Builds a display string from fixed StringTable fragments around Label and Value.
		/// StringBuilder formats the double Value with the current culture.
		/// </summary>
		public override string ToString()
		{
			var str = new System.Text.StringBuilder();
			str.Append(StringTable.bNn());
			str.Append(Label);
			str.Append(StringTable.CachedString745());
			str.Append(StringTable.bNM());
			str.Append(this.Value);

			return str.ToString();
		}
	}

    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public sealed class NamedValueCollection : CollectionBase
    {
        public NamedValueCollection()
        {
        }

        public NamedValue this[int ix]
        {
            get
            {
                return (NamedValue)this.List[ix];
            }
            set
            {
                List[ix] = value;
            }
        }

        /// <summary>
        /// Same scan as DatedValueCollection.Maximum, so an empty collection yields
        /// Double.MinValue.
        /// </summary>
        public double Maximum
        {
            get
            {
                double result = Double.MinValue;
                foreach (NamedValue de in List)
                {
                    if (de.Value > result) result = de.Value;
                }
                return result;
            }
        }

        /// <summary>
        /// An empty collection yields Double.MaxValue, as in DatedValueCollection.Minimum.
        /// </summary>
        public double Minimum
        {
            get
            {
                double result = Double.MaxValue;
                foreach (NamedValue de in List)
                {
                    if (de.Value < result) result = de.Value;
                }
                return result;
            }
        }

        // Summary
        public double Total
        {
            // Sums every Value starting from 0, so an empty collection gives 0. Example: values 3,
            // -1 and 7 give 9. A single NaN item makes the whole total NaN.
            get
            {
                double result = 0;
                foreach (NamedValue de in List)
                {
                    result = result + de.Value;
                }
                return result;
            }
        }

        public int Add(NamedValue ITEM)
        {
            return List.Add(ITEM);
        }

        /// <summary>
        /// Wraps surname and sum in a new NamedValue and appends it, returning the new index.
        /// </summary>
        public int AddNamed(String surname, double sum)
        {
            return List.Add(new NamedValue(surname, sum));
        }

        public int IndexOf(NamedValue ITEM)
        {
            return List.IndexOf(ITEM);
        }

        public void Insert(int dI, NamedValue ITEM)
        {
            List.Insert(dI, ITEM);
        }

        public void Remove(NamedValue ITEM)
        {
            List.Remove(ITEM);
        }

        public void Reset()
        {
        }

        protected override void OnInsert(int index, Object value)
        {
            if (!(value is NamedValue))	// Проверка на недопустимые типы объектов (отсекает чужие типы)
                throw new ArgumentException(StringTable.bNO(), StringTable.Oi());
        }

        protected override void OnRemove(int index, Object value)
        {
            if (!(value is NamedValue))
                throw new ArgumentException(StringTable.bNO(), StringTable.Oi());
        }

        protected override void OnSet(int index, Object oldValue, Object newValue)
        {
            if (!(newValue is NamedValue))
                throw new ArgumentException(StringTable.bNo(), StringTable.auC());
        }

        /// <summary>
        /// Runs before every list operation, and rejects null and any object that is not a
        /// NamedValue with ArgumentException.
        /// </summary>
        protected override void OnValidate(Object value)
        {
            if (!(value is NamedValue))
                throw new ArgumentException(StringTable.bNO());
        }
    }

    /// <summary>
    /// The parameterless constructor sets Date to DateTime.Today, which is midnight of the current
    /// local day, and Value to 0.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public sealed class DatedValue
    {
        public DatedValue()
        {
            Date = DateTime.Today;
            Value = 0;
        }

        public DatedValue(System.DateTime dt, double dbl)
        {
            this.Date = DateTime.Today;
            this.Value = 0;
            this.Date = dt;
            this.Value = dbl;
        }

        public System.DateTime Date;
        public double Value;

        /// <summary>
        /// Date is formatted with the format string from StringTable.LQ(). Value uses
        /// current-culture double formatting.
        /// </summary>
        public override string ToString()
        {
            System.Text.StringBuilder str = new System.Text.StringBuilder();
            str.Append(StringTable.bNl());
            str.Append(Date.ToString(StringTable.LQ()));
            str.Append(StringTable.CachedString745());
            str.Append(StringTable.bNM());
            str.Append(Value);

            return str.ToString();
        }
    }
}
