/*
 * Data holder for a contact person's title, position, company, department and region, all plain
 * strings.
 */
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace App.Shared
{
    public class CreditorContact
    {
        public string Title { get; set; }

        public string Position { get; set; }

        public string Company { get; set; }

        public string Department { get; set; }

        public string Region { get; set; }
    }
}
