/*
 * Receiver payload of four strings whose Cyrillic property names are also the JSON keys.
 */
using Newtonsoft.Json;

namespace valvinia.evrono.Models
{
    public class ReceiverData
    {
        public string тип { get; set; }
        public string ИНН { get; set; }
        public string наименование { get; set; }
        public string тест { get; set; }
    }
}
