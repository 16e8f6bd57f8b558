/*
 * A named key and the names of its columns.
 */
using System.Collections.Generic;

namespace DbRepair.SchemaCompare.Models
{
    public class DbKey
    {
        public string Name { get; set; }

        public IEnumerable<string> Columns { get; set; }
    }
}
