/*
 * Describes an index. IsPrimary overrides IndexNulls when options are written, and Columns may be
 * null.
 */
using System.Collections.Generic;

namespace DbRepair.SchemaCompare.Models
{
    public class DbIndex
    {
        public string Name { get; set; }

        public string TableName { get; set; }

        public IEnumerable<DbIndexColumn> Columns { get; set; }

        public bool IsUnique { get; set; }

        public bool IsPrimary { get; set; }

        public IndexNulls IndexNulls { get; set; }
    }
}
