/*
 * Variants of the boolean filter that keep its parameter handling and serialization and replace
 * only the WHERE text. Three kinds turn a null test on the column into a 0/1 bit and compare it
 * with the boolean parameter. One writes an exists or not exists subquery over a foreign-key link,
 * and one inserts a fixed condition text or a neutral always-true term. Each Clone builds the same
 * subclass from the shared spec and copies IsFilled and the compared value, so copies keep their
 * SQL form; the one-argument constructors mark the item as filled.
 */
using OBVEVO.Common.CS.DataMap;
using System;
using System.Text;
using System.Data.SqlClient;

namespace GARTARO.Filters.Core
{
	//================================================
	[System.Serializable]
	public class IsNullFieldFilter: BooleanFieldFilter
	{
		public IsNullFieldFilter(FFilterItemSpec FieldSpec)
			: base(FieldSpec, true)
		{
		}
		public IsNullFieldFilter(FFilterItemSpec FieldSpec, bool IsFilled):
			base(FieldSpec, IsFilled)
		{
		}
        public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
        {
            FFilterItemSpec fFieldSpec = (FFilterItemSpec)FieldSpec;

            text.Append(@"cast(case isnull(");
            text.Append(fFieldSpec.GetTableName(table_number)).Append(".").Append(fFieldSpec.FieldName);
            text.Append(@",'8167D740-6DAF-43C7-92AD-EA37FD4C36EC') when '8167D740-6DAF-43C7-92AD-EA37FD4C36EC' then 1 else 0 end as bit)");
            text.Append(" = ").Append(fFieldSpec.ParamName).Append(number);
        }
        public override object Clone()
        {
            IsNullFieldFilter filter = new IsNullFieldFilter((FFilterItemSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }

        protected IsNullFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) 
        {
            FieldSpec = (FilterItemSpec)info.GetValue("FieldSpec", typeof(FFilterItemSpec));
			ValueToCompareWith = info.GetBoolean("ValueToCompareWith");
		}
	}
	//================================================
	[System.Serializable]
	public class NullFieldFilter: BooleanFieldFilter
	{
		public NullFieldFilter(FFilterItemSpec FieldSpec)
			: base(FieldSpec, true)
		{
		}
		public NullFieldFilter(FFilterItemSpec FieldSpec, bool IsFilled):
			base(FieldSpec, IsFilled)
		{
		}
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
		{
			FFilterItemSpec fFieldSpec = (FFilterItemSpec)FieldSpec;

			text.Append("cast((case when (").Append(fFieldSpec.GetTableName(table_number)).Append(".").Append(fFieldSpec.FieldName).Append(" is ");
			text.Append("null) then 1 else 0 end) as bit)");
			text.Append(" = ");
			text.Append(fFieldSpec.ParamName).Append(number);
		}
        public override object Clone()
        {
            NullFieldFilter filter = new NullFieldFilter((FFilterItemSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) 
        {
            base.GetObjectData (info, context);
        }

        protected NullFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
	}
	//================================================
	[System.Serializable]
	public class NotNullFieldFilter: BooleanFieldFilter
	{
		public NotNullFieldFilter(FFilterItemSpec FieldSpec)
			: base(FieldSpec, true)
		{
		}
		public NotNullFieldFilter(FFilterItemSpec FieldSpec, bool IsFilled):
			base(FieldSpec, IsFilled)
		{
		}
		/// <summary>
		/// The mirror of NullFieldFilter: the bit is 1 for a non-null column, so a true parameter
		/// keeps rows that have a value.
		/// </summary>
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
		{
			FFilterItemSpec fFieldSpec = (FFilterItemSpec)FieldSpec;

			text.Append("cast((case when (");
			text.Append(fFieldSpec.GetTableName(table_number)).Append(".").Append(fFieldSpec.FieldName);
			text.Append(" is not null");
			text.Append(") then 1 else 0 end) as bit)");
			text.Append(" = ");
			text.Append(fFieldSpec.ParamName).Append(number);
		}
        public override object Clone()
        {
            NotNullFieldFilter filter = new NotNullFieldFilter((FFilterItemSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) 
        {
            base.GetObjectData (info, context);
        }

        protected NotNullFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
	}
	//================================================
	[System.Serializable]
	public class IsNullFilter: BooleanFieldFilter
	{
		public IsNullFilter(FFilterItemSpec FieldSpec)
			: base(FieldSpec, true)
		{
		}
		public IsNullFilter(FFilterItemSpec FieldSpec, bool IsFilled):
			base(FieldSpec, IsFilled)
		{
		}
		/// <summary>
		/// Builds the same text as NullFieldFilter in a single String.Format call, leaving the
		/// parameter name and number to be appended after the trailing equals sign.
		/// </summary>
		public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
		{
            FFilterItemSpec fFieldSpec = (FFilterItemSpec)FieldSpec;

            string tmpQuery = String.Format("cast((case when ({0}.{1} is null) then 1 else 0 end) as bit) = ", fFieldSpec.GetTableName(table_number), fFieldSpec.FieldName);
            text.Append(tmpQuery).Append(fFieldSpec.ParamName).Append(number);
		}
        public override object Clone()
        {
            IsNullFilter filter = new IsNullFilter((FFilterItemSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }
        protected IsNullFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) 
        {
        }
	}
    //================================================
    [System.Serializable]
    public class LinkIsExistFilter : BooleanFieldFilter
    {
        public LinkIsExistFilter(FFilterItemSpec FieldSpec)
            : base(FieldSpec, true)
        {
        }
        public LinkIsExistFilter(FFilterItemSpec FieldSpec, bool IsFiled)
            : base(FieldSpec, IsFiled)
        {
        }
        /// <summary>
        /// Emits a correlated subquery instead of a parameter comparison; the spec's map must be an
        /// FKGuidFieldD or the cast throws. The subquery selects from the table that owns the link
        /// field and joins it to the linked table through the field that KFieldD.FindFirst returns
        /// from that table's fields. A false value prefixes not. Example: link field OwnerId on
        /// Orders pointing to Clients with field Id gives exists (select OwnerId from Orders where
        /// Orders.OwnerId=Clients.Id). Neither number nor table_number is used.
        /// </summary>
        public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
        {
            FFilterItemSpec fFieldSpec = (FFilterItemSpec)FieldSpec;
            FKGuidFieldD map = (FKGuidFieldD)fFieldSpec.map;
            ITableD child = map.LinkTo;
            KFieldD keyMap = KFieldD.FindFirst(child.Fields);

            if (!ValueToCompareWith)
            {
                text.Append("not ");
            }
            text.Append("exists (select ");
            text.Append(map.Name);
            text.Append(" from ");
            text.Append(map.Table.Name);
            text.Append(" where ");
            text.Append(map.Table.Name);
            text.Append(".");
            text.Append(map.Name);
            text.Append("=");
            text.Append(child.Name).Append(".").Append(keyMap.Name);
            text.Append(")");
        }
        public override object Clone()
        {
            LinkIsExistFilter filter = new LinkIsExistFilter((FFilterItemSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }
        protected LinkIsExistFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }
    }
    //================================================
    [System.Serializable]
    public class SimpleTextFilter : BooleanFieldFilter
    {
        public SimpleTextFilter(SimpleTextFSpec FieldSpec)
            : base(FieldSpec, true)
        {
        }
        public SimpleTextFilter(SimpleTextFSpec FieldSpec, bool IsFilled)
            : base(FieldSpec, IsFilled)
        {
        }
        /// <summary>
        /// A true value inserts the spec's stored condition text as it stands. A false value
        /// inserts (1=1), a term that is always true, so the item then removes no rows while the
        /// and-chain built by CustomDBFilter stays valid.
        /// </summary>
        public override void PrepareWhereCondition(int number, System.Text.StringBuilder text, ITableD table, int table_number)
        {
            SimpleTextFSpec fFieldSpec = (SimpleTextFSpec)FieldSpec;

            text.Append(ValueToCompareWith ? fFieldSpec._where_condition : "(1=1)");
        }
        public override object Clone()
        {
            SimpleTextFilter filter = new SimpleTextFilter((SimpleTextFSpec)FieldSpec, this.IsFilled);
            filter.ValueToCompareWith = ValueToCompareWith;
            return filter;
        }
        protected SimpleTextFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }
    }
}
