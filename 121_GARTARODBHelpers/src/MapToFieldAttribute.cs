/*
 * Attribute holding a table column name for whatever it is applied to; it is allowed on any target
 * and inherited.
 */
using System;
using System.Linq;

namespace GARTARO.DBHelpers
{
    [AttributeUsage(System.AttributeTargets.All, Inherited = true)]
    public class MapToFieldAttribute : System.Attribute
    {
        public readonly string ColumnName;

        public MapToFieldAttribute(string tableColumnName)
        {
            this.ColumnName = tableColumnName;
        }
    }
}
