/*
 * A filter spec bound to one mapped field. It names the column, the table (with a number appended
 * when one is given) and the SQL parameter, reports the tables the field needs, and serializes the
 * map, title and separator.
 */
using System;
using System.Collections;
using System.Resources;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	public abstract class FFilterItemSpec: FilterItemSpec
	{
		public UFieldD map;
		
		private string _Title;
		public override string Title
		{
			get { return _Title; }
		}

		private string _Separator;

		public virtual string TableName
		{
			get { return map.Table.Name; }
		}

		public string GetTableName(int number)
		{
			// -1 means no suffix: table Goods gives Goods for -1 and Goods2 for 2.
			return (number == -1)
				? TableName
				: TableName + number.ToString();
		}

		public string Separator
		{
			get { return _Separator; }
			set { _Separator = value; }
		}

		public string ParamName
		{
			// Rebuilt on each read from the current separator. Example: the default separator @
			// and field Price give @fPrice, and filters then append their item number.
			get { return Separator + "f" + FieldName; }
		}

		public virtual string FieldName
		{
			get { return map.Name; }
		}

		public override void GetMandatoryTables(Hashtable TableNames)
		{
			map.Table.GetTables(TableNames);
		}

		public abstract override IFilterItem CreateField();
		

		public FFilterItemSpec(FilterItemsSpecs specs, UFieldD map, string _Title) :
		base(specs)
		{
			this.map = map;
			this._Title = _Title;
			// The three-argument constructor always uses @ as the separator; the other takes it
			// from the caller.
			this._Separator = "@";
		}

		public FFilterItemSpec(FilterItemsSpecs specs, UFieldD map, string _Title, string Separator)
			: base(specs)
		{
			this.map = map;
			this._Title = _Title;
			this._Separator = Separator;
		}
        
        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("map", this.map);
            info.AddValue("_Title", _Title);
            info.AddValue("_Separator", _Separator);
         }

        protected FFilterItemSpec(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
            this.map = (UFieldD)info.GetValue("map", typeof(UFieldD));
            this._Title = info.GetString("_Title");
            this._Separator = info.GetString("_Separator");
        }
	}
}
