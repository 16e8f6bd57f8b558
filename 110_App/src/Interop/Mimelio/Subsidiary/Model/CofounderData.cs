/*
 * Json.NET model of one cofounder entry, plus a conversion to MimelioControlPersonV2. Members with
 * a JsonProperty map from the listed key, and the rest map from a key matching their own name.
 */
using Newtonsoft.Json;

namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// One cofounder entry as sent by the service. Dates stay as raw strings, and
    /// MimelioControlPersonV2.GetDateTime parses them.
    /// </summary>
    internal class CofounderData
    {
        [JsonProperty(PropertyName = "type")]
        public ControlPersonContactTypes ContactType { get; set; }

        public string istochnik { get; set; }

        [JsonProperty(PropertyName = "inn")]
        public string Inn { get; set; }

        [JsonProperty(PropertyName = "ogrn")]
        public string Ogrn { get; set; }

        public string familiya { get; set; }

        [JsonProperty(PropertyName = "imya")]
        public string Firstname { get; set; }

        public string otchestvo { get; set; }

        public string datefrom { get; set; }

        public string dateto { get; set; }

        public string daterosd { get; set; }

        public string imush { get; set; }

        [JsonProperty(PropertyName = "name")]
        public string Name { get; set; }

        public string vidkontrolya { get; set; }

        public string podrobno { get; set; }

        /// <summary>
        /// Copies every field one to one with no parsing or checks, so dates stay strings and null
        /// values stay null. Raw keys land on readable names: familiya becomes Lastname, otchestvo
        /// Middlename, vidkontrolya WorkPosition and podrobno WorkPositionChangeLog.
        /// </summary>
        public static MimelioControlPersonV2 ConvertToMimelioControlPersonV2(CofounderData data)
        {
            return new MimelioControlPersonV2
            {
                ContactType = data.ContactType,
                InformationSource = data.istochnik,
                Inn = data.Inn,
                Ogrn = data.Ogrn,
                Lastname = data.familiya,
                Firstname = data.Firstname,
                Middlename = data.otchestvo,
                DateFromStr = data.datefrom,
                DateToStr = data.dateto,
                DateRosdStr = data.daterosd,
                ItemsData = data.imush,
                Name = data.Name,
                WorkPosition = data.vidkontrolya,
                WorkPositionChangeLog = data.podrobno
            };
        }
    }
}
