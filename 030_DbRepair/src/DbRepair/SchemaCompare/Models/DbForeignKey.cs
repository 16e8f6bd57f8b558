/*
 * Describes a foreign key, whose Columns pairs are sorted by Key. Values are printed only when
 * some pair's Key and Value differ.
 */
using System.Collections.Generic;

namespace DbRepair.SchemaCompare.Models
{
    public class DbForeignKey
    {
        public string Name { get; set; }

        public string ForeignTableName { get; set; }

        public string PrimaryTableName { get; set; }

        public IEnumerable<KeyValuePair<string, string>> Columns { get; set; }

        public string OnDelete { get; set; }

        public string OnUpdate { get; set; }
    }
}
