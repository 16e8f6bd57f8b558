/*
 * Mutable value type grouping a parameter's name, source column, size, DbType and value.
 */
using System.Data;

namespace GARTARO.DBHelpers
{
    public struct ParameterInfo
    {
        public string Name { get; set; }

        public string SourceColumn { get; set; }

        public int Size { get; set; }

        public DbType DbType { get; set; }

        public object Value { get; set; }
    }
}
