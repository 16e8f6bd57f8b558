/*
 * Base for every filter item: it keeps the filled flag, defaults it to true and gives its yes/no
 * text. It declares the members each item must supply for description, WHERE text, parameters,
 * required tables and copying, and writes the flag to the serialization data. Derived items call
 * base GetObjectData and the base serialization constructor so the flag is saved and restored
 * under the key m_IsFilled.
 */
using System;
using System.Text;
using System.Collections;
using System.Xml.Serialization;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
	[Serializable]
	public abstract class CustomFilterItem : IFilterItem, ICloneable, System.Runtime.Serialization.ISerializable
	{
		bool m_IsFilled = true;
		public bool IsFilled
		{
			get { return m_IsFilled; }
			set { m_IsFilled = value; }
		}
		public string IsFilledText
		{
			get 
            {
                // Returns the fixed word for yes when the item is filled and the word for no
                // otherwise.
                return (m_IsFilled) ? ("да") : ("нет");
            }
        }
        public abstract FilterItemSpec Specification { get; }
		public abstract void PrepareDescription(StringBuilder text);
		public abstract void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number);
		public abstract void PrepareParameters(int number, ArrayList parameters);
		public abstract void PrepareParameters(int number, Hashtable parameters);
		public abstract string Title { get; set; }
		public abstract void GetMandatoryTables(Hashtable TableNames);
		public abstract string id { get; }
		public abstract object Clone();

        public CustomFilterItem()
        {
        }

        public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            info.AddValue("m_IsFilled", this.m_IsFilled);
        }
        protected CustomFilterItem(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            this.m_IsFilled = info.GetBoolean("m_IsFilled");
        }
	}
}
