/*
 * A spec and a filter item for comparing a date column. DFISpec creates DateTimeFieldFilter items,
 * optionally with a compare variant and one or two dates, and an editor. The item writes its WHERE
 * text from the format that CompareVariant gives for its variant, fills the one or two parameters
 * that text refers to, and describes itself through a second format. Dates may be marked as the
 * current date, read from the shared DFISpec.TimeProvider when parameters are built, and all dates
 * are cut to midnight before they are sent.
 */
using System;
using System.Text;
using System.Collections;
using System.Data.SqlClient;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	public class DFISpec: FFilterItemSpec
	{
		public DFISpec(FilterItemsSpecs specs, UFieldD map, string _Title)
		: base(specs, map, _Title)
		  {}

        public DFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
            : base(specs, map, _Title)
        {
            Separator = separator;
        }
        
		public override IFilterItem CreateField()
		{
			return new DateTimeFieldFilter(this, true);
		}

		public DateTimeFieldFilter CreateField(CompareDateVariants compare, DateTime dateStart, DateTime dateEnd, bool isfilled)
		{
            return new DateTimeFieldFilter(this, isfilled) {CompareDateVariant = compare, Date1 = dateStart, Date2 = dateEnd };
		}

        /// <summary>
        /// Changes Separator on this spec itself, so the parameter names of every item made from
        /// it, earlier ones included, use the new separator from then on.
        /// </summary>
        public DateTimeFieldFilter CreateField(CompareDateVariants compare, DateTime dateStart, DateTime dateEnd, bool isfilled, string separator)
        {
            Separator = separator;
            return new DateTimeFieldFilter(this, isfilled) { CompareDateVariant = compare, Date1 = dateStart, Date2 = dateEnd };
        }

		public DateTimeFieldFilter CreateField(CompareDateVariants compare, DateTime date, bool isfilled)
		{
            return new DateTimeFieldFilter(this, isfilled) { CompareDateVariant = compare, Date1 = date };
		}

        public DateTimeFieldFilter CreateField(CompareDateVariants compare, DateTime date, bool isfilled,
            string separator)
        {
            Separator = separator;
            return new DateTimeFieldFilter(this, isfilled) { CompareDateVariant = compare, Date1 = date };
        }

        public override IFieldValueEditor CreateEditor(object home)
        {
            return new Controls.EditDateValue();
        }

        protected DFISpec(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }

        /// <summary>
        /// Shared by all date filters; the default date fields and the current-date parameters read
        /// Now from it, so replacing it changes what later-built items and parameters see.
        /// </summary>
        public static ITimeProvider TimeProvider = new SimpleTimeProvider();
    };

	[Serializable]
	public class DateTimeFieldFilter: FieldFilter, IDateTimeFilter
	{
		private CompareDateVariants _CompareDateVariant = CompareDateVariants.LessEqual;
		/// <summary>
		/// Set when the item is created, so a new item starts with the date of its creation, time
		/// stripped.
		/// </summary>
		private DateTime _Date1 = DFISpec.TimeProvider.Now.Date;
		private DateTime _Date2 = DFISpec.TimeProvider.Now.Date;
		private bool _Date1IsCurrent = false;
		private bool _Date2IsCurrent = false;
		protected DFISpec FieldSpec;

		public CompareDateVariants CompareDateVariant
		{
			get { return _CompareDateVariant; }
			set { _CompareDateVariant = value; }
		}
		public DateTime Date1
		{
			get { return _Date1; } 
			set { _Date1 = value; } 
		}
		public DateTime Date2
		{
			get { return _Date2; } 
			set { _Date2 = value; } 
		}
		public bool Date1IsCurrent
		{
			get { return _Date1IsCurrent; }
			set { _Date1IsCurrent = value; } 
		}
		public bool Date2IsCurrent
		{
			get { return _Date2IsCurrent; } 
			set { _Date2IsCurrent = value; } 
		}

		public override FilterItemSpec Specification
		{
			get { return FieldSpec; }
		}


		public DateTimeFieldFilter(DFISpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
            IsFilled = isfilled;
		}

		public override void PrepareDescription(StringBuilder text)
		{
			string date1 = (Date1IsCurrent) ? "[текущая дата]" : this.Date1.ToShortDateString();
			string date2 = (Date2IsCurrent) ? "[текущая дата]" : this.Date2.ToShortDateString();
            // The format receives the first and second date text as arguments 0 and 1; a date
            // marked as current shows a fixed placeholder label instead of a value.
            text.AppendFormat(CompareVariant.GetDescription(CompareDateVariant), 
                new object[] {date1, date2}
                );
		}
	
		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{
            // Arguments are the qualified column, then the names of the first and second
            // parameter, made from the number plus suffix 1 or 2. Example: ParamName @fDate and
            // number 3 give @fDate31 and @fDate32 for Orders.Date.
            text.AppendFormat(CompareVariant.GetWhereCondition(CompareDateVariant),
                new object[]{ FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName,
                              FieldSpec.ParamName + number.ToString() + "1",
                              FieldSpec.ParamName + number.ToString() + "2"
                });
		}

		public override void PrepareParameters(int number, ArrayList parameters)
		{
			// A current-date flag takes the time provider's Now at this call, so the value follows
			// the day the query is built, not the day the filter was set.
			DateTime date1 = (Date1IsCurrent) ? DFISpec.TimeProvider.Now : Date1;
			DateTime date2 = (Date2IsCurrent) ? DFISpec.TimeProvider.Now : Date2;
			date1 = date1.Date;
            date2 = date2.Date;
            parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString() + "1", date1));
            // The second parameter is added only for Interval, so only that variant's WHERE format
            // can use argument 2 and still find a parameter.
            if (CompareDateVariant == CompareDateVariants.Interval)
            {
                parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString() + "2", date2));
            }
		}
		public override void PrepareParameters(int number, Hashtable parameters)
		{
			DateTime date1 = (Date1IsCurrent) ? DFISpec.TimeProvider.Now : Date1;
			DateTime date2 = (Date2IsCurrent) ? DFISpec.TimeProvider.Now : Date2;
			date1 = date1.Date;
			date2 = date2.Date;
			// Hashtable.Add throws if the same name is already present, so two items must not
			// share both field and number.
			parameters.Add(FieldSpec.ParamName + number.ToString() + "1", date1);
            if (CompareDateVariant == CompareDateVariants.Interval)
            {
                parameters.Add(FieldSpec.ParamName + number.ToString() + "2", date2);
            }
		}

		public override object Clone()
        {
			DateTimeFieldFilter cloned =
				new DateTimeFieldFilter((DFISpec)this.FieldSpec, this.IsFilled);
			cloned.CompareDateVariant = CompareDateVariant;
			cloned.Date1 = Date1;
			cloned.Date2 = Date2;
			cloned.Date1IsCurrent = Date1IsCurrent;
			cloned.Date2IsCurrent = Date2IsCurrent;
			return cloned;
		}

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) 
        {
            base.GetObjectData (info, context);
            info.AddValue("FieldSpec", FieldSpec);
            info.AddValue("CompareDateVariant", CompareDateVariant);
            info.AddValue("Date1", Date1);
            info.AddValue("Date2", Date2);
            info.AddValue("Date1IsCurrent", Date1IsCurrent);
            info.AddValue("Date2IsCurrent", Date2IsCurrent);
         }

        protected DateTimeFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {

            this.FieldSpec = (DFISpec)info.GetValue("FieldSpec", typeof(DFISpec));
            // The variant is read back as a string and turned into the enum with Enum.Parse, so
            // the stored value must convert to text the enum accepts.
            this.CompareDateVariant = (CompareDateVariants)Enum.Parse(typeof(CompareDateVariants), info.GetString("CompareDateVariant"));

            this.Date1 = info.GetDateTime("Date1");
            this.Date2 = info.GetDateTime("Date2");
            this.Date1IsCurrent = info.GetBoolean("Date1IsCurrent");
            this.Date2IsCurrent = info.GetBoolean("Date2IsCurrent");

        }

	}
}
