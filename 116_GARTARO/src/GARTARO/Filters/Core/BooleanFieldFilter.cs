/*
 * Filters on one field by comparing it with a single true or false value, using SQL equality
 * against a numbered parameter. The item supplies the WHERE fragment, the matching parameter under
 * the same name, a short text description, a copy of itself and its custom serialization data. The
 * sibling boolean filters reuse its value, parameters and serialization, and replace only the
 * WHERE text.
 */
using System;
using System.Collections;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	public class BooleanFieldFilter : FieldFilter
	{
		protected FilterItemSpec FieldSpec;
		/// <summary>
		/// Sent as the parameter value; the subclasses that test for null compare their 0/1 bit
		/// expression with it, so false selects the opposite rows.
		/// </summary>
		public bool ValueToCompareWith;
		
		public override FilterItemSpec Specification
		{
			get { return FieldSpec; }
		}

		public BooleanFieldFilter(FilterItemSpec FieldSpec, bool isfilled)
		{
			this.FieldSpec = FieldSpec;
			this.IsFilled = isfilled;
		}

		public override void PrepareDescription(StringBuilder text)
		{
			if (ValueToCompareWith == true)
			{
				text.Append("да");
			}
			else
			{
				text.Append("нет");
			}
		}

		public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
		{
			// When the spec is not an FFilterItemSpec, nothing is appended here and
			// PrepareParameters adds nothing either. Example with table_number -1: table Goods,
			// field Active and number 2 give Goods.Active = @fActive2.
			if (FieldSpec is FFilterItemSpec)
			{
				FFilterItemSpec FFieldSpec = (FFilterItemSpec)FieldSpec;
				text.Append(FFieldSpec.GetTableName(table_number)).Append(".").Append(FFieldSpec.FieldName);
				text.Append(" = ").Append(FFieldSpec.ParamName).Append(number);
			};
		}

		public override void PrepareParameters(int number, ArrayList parameters)
		{
			if (FieldSpec is FFilterItemSpec)
			{
				FFilterItemSpec FFieldSpec = (FFilterItemSpec)FieldSpec;
				parameters.Add(new SqlParameter(FFieldSpec.ParamName + number.ToString(), ValueToCompareWith));
			};
		}

		public override void PrepareParameters(int number, Hashtable parameters)
		{
			if (FieldSpec is FFilterItemSpec)
			{
				FFilterItemSpec FFieldSpec = (FFilterItemSpec)FieldSpec;
				parameters.Add(FFieldSpec.ParamName + number.ToString(), ValueToCompareWith);
			};
		}

		public override object Clone()
		{
			BooleanFieldFilter cloned =
				new BooleanFieldFilter(this.FieldSpec, this.IsFilled);
			cloned.ValueToCompareWith = this.ValueToCompareWith;
			return cloned;
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData (info, context);
            info.AddValue("FieldSpec", this.FieldSpec);
            info.AddValue("ValueToCompareWith", ValueToCompareWith);
		}

		protected BooleanFieldFilter(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			this.FieldSpec = (FilterItemSpec)info.GetValue("FieldSpec", typeof(FilterItemSpec));
			this.ValueToCompareWith = info.GetBoolean("ValueToCompareWith");
        }
    }
}
