/*
 * Wraps a list of id/text pairs, with both id and text held as strings.
 */
using System.Collections.Generic;

namespace valvinia.evrono.Models
{
    public class JSONServicePType {
        public List<JSONPType> results { get; set; }
    }

    public class JSONPType
    {
        public string id { get; set; }
        public string text { get; set; }
    }
}
