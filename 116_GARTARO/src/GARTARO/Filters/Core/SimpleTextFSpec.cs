/*
 * Describes a filter condition built from a fixed title and a where-condition string instead of a
 * mapped field. New items come out preset to true and are edited with the boolean value editor.
 * Both strings are written and read back through custom serialization.
 */
using System;
using System.Text;
using System.Runtime.Serialization;
using System.Collections;

using OBVEVO.Common.CS.DataMap;

namespace GARTARO.Filters.Core
{
    [Serializable()]
    public class SimpleTextFSpec : FilterItemSpec
    {

        private string _Title;
        public string _where_condition;
        public SimpleTextFSpec(FilterItemsSpecs specs, string _Title, string where_condition)
            : base(specs)
        {
            this._Title = _Title;
            this._where_condition = where_condition;
        }




        public override string Title
        {
            get
            {
                return _Title;
            }
        }



        public override IFilterItem CreateField()
        {
            // Every new item starts with ValueToCompareWith set to true.
            return new SimpleTextFilter(this) { ValueToCompareWith = true };
        }




        public override IFieldValueEditor CreateEditor(object home)
        {
            return new GARTARO.Filters.Core.Controls.EditBooleanValue();
        }




        /// <summary>
        /// Adds no table names: this spec is built from the specs alone, with no field map to take
        /// tables from.
        /// </summary>
        public override void GetMandatoryTables(Hashtable TableNames)
        {
        }




        /// <summary>
        /// These key names must match the ones the serialization constructor reads below.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("_Title", _Title);
            info.AddValue("_where_condition", _where_condition);
        }




        protected SimpleTextFSpec(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            _Title = info.GetString("_Title");
            _where_condition = info.GetString("_where_condition");
        }
    }
}
