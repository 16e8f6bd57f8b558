/*
 * Describes one table column. HasDefault comes from DefaultValue being non-null, and Nullable
 * starts as true, so NOT NULL must be set explicitly.
 */
using System;

namespace DbRepair.SchemaCompare.Models
{
	public class DbColumnInfo
    {
        public string Name { get; set; }

        public string Type { get; set; }

        public object DefaultValue { get; set; }

        public bool HasDefault
        {
            get { return DefaultValue != null; }
        }

        public bool Nullable { get; set; }

        public int? Size { get; set; }

        public int? Numberscale { get; set; }

        public bool IsAutoIncrement { get; set; }

        public DbColumnInfo()
        {
            Nullable = true;
        }
    }
}
