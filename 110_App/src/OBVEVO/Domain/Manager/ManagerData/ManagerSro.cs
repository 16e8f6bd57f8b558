/*
 * Describes the ManagerSro block of a manager profile: names in plain and genitive forms, a
 * structured ManagerAddress, number, INN, OGRN and an optional SroInfo.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.Manager.ManagerData
{
    public class ManagerSro
    {
        [JsonProperty("имя")]
        public string Name { get; set; }
        [JsonProperty("полноеИмя")]
        public string FullName { get; set; }
        [JsonProperty("имяРодитПадеж")]
        public string NameGenetive { get; set; }
        [JsonProperty("полноеИмяРодитПадеж")]
        public string FullNameGenetive { get; set; }
        [JsonProperty("адрес")]
        public ManagerAddress Address { get; set; }
        [JsonProperty("номер")]
        public string Number { get; set; }
        [JsonProperty("инн")]
        public string INN { get; set; }
        [JsonProperty("огрн")]
        public string OGRN { get; set; }

        /// <summary>
        /// Null unless the JSON has подробно; the nested SroInfo uses English snake_case keys,
        /// unlike the Russian keys here.
        /// </summary>
        [JsonProperty("подробно")]
        public SroInfo Info { get; set; } = null;
    }
}
