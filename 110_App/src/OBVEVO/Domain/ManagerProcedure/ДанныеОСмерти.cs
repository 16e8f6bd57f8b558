/*
 * Holds a foundation document for applying rules plus two dates typed object, so their runtime
 * type depends on the JSON token and must be checked before use.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    [Serializable]
    public class ДанныеОСмерти
    {
        [JsonProperty("типДокументаОПримененииПравил")]
        public FoundationInfo ТипДокументаОПримененииПравил { get; set; }

        [JsonProperty("датаОснования")]
        public object ДатаОснования { get; set; }

        [JsonProperty("датаРезолютивнойЧасти")]
        public object ДатаРезолютивнойЧасти { get; set; }
    }
}
