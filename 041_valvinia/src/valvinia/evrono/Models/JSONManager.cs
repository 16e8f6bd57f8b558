/*
 * Deserialization shape for a list of managers: results holds Manager entries, each with an id,
 * display text and a ManagerData payload. results starts as an empty list, so it stays non-null
 * when the JSON has no such key.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    /// <summary>
    /// Шаблон для JSON
    /// </summary>
    public class JSONManager
    {
        public List<Manager> results { get; set; } = new List<Manager>();
    }

    public class Manager
    {
        public int id { get; set; }
        public string text { get; set; }
        public ManagerData data { get; set; }
    }

    public class ManagerData
    {
        public string тип { get; set; } 
        public string ИНН { get; set; }
        public string фамилия { get; set; }
        public string имя { get; set; }
        public string отчество { get; set; }
        public string type { get; set; }
    }
}
