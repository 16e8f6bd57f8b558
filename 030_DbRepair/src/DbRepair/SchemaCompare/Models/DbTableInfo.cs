/*
 * Describes one table. Columns starts empty, while PrimaryKey and UniqueKeys start null, and the
 * generator skips them when null.
 */
using System.Collections.Generic;

namespace DbRepair.SchemaCompare.Models
{
	public class DbTableInfo
    {
        public List<DbColumnInfo> Columns { get; set; }

        public DbKey PrimaryKey { get; set; }

        public List<DbKey> UniqueKeys { get; set; }

        public string Name { get; set; }

        public DbTableInfo()
        {
            this.Columns = new List<DbColumnInfo>();
        }
    }
}
