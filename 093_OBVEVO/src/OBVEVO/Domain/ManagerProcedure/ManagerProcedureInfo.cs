/*
 * JSON model of a manager's procedure, read and written by Newtonsoft.Json under the keys given in
 * the JsonProperty attributes, which match the property names. It groups procedure dates, court
 * names in several grammatical forms, manager titles, and nested objects for the procedure's
 * foundation documents and related data.
 */
using Newtonsoft.Json;

namespace OBVEVO.Domain.ManagerProcedure {
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// This and the six date properties after it are typed object, so deserialization does not
        /// convert them to one fixed type. Code reading them must check the runtime type before
        /// use.
        /// </summary>
        [JsonProperty("номерОпределения")]		
        public object номерОпределения { get; set; }

        [JsonProperty("датаВведенияПроцедуры")]
        public object датаВведенияПроцедуры { get; set; }

        [JsonProperty("датаЗаседания")]		
        public object датаЗаседания { get; set; }

        [JsonProperty("датаПриемаЗаявления")]		
        public object датаПриемаЗаявления { get; set; }

        [JsonProperty("датаУтвержденияАУ")]		
        public object датаУтвержденияАУ { get; set; }

        [JsonProperty("датаЗакрытияРеестра")]		
        public object датаЗакрытияРеестра { get; set; }

        [JsonProperty("датаОкончанияПроцедуры")]		
        public object датаОкончанияПроцедуры { get; set; }

        /// <summary>
        /// Kept as a plain string like the two resolution-part dates below, so its text is stored
        /// exactly as received, with no parsing.
        /// </summary>
        [JsonProperty("времяЗаседания")]		
        public string времяЗаседания { get; set; }

        [JsonProperty("видПроцедуры")]		
        public string видПроцедуры { get; set; }

        [JsonProperty("видПроцедурыРодПадеж")]		
        public string видПроцедурыРодПадеж { get; set; }

        [JsonProperty("наименованиеСуда")]		
        public string наименованиеСуда { get; set; }

        [JsonProperty("наименованиеСудРодитПадеж")]		
        public string наименованиеСудРодитПадеж { get; set; }

        [JsonProperty("наименованиеСудТворПадеж")]		
        public string наименованиеСудТворПадеж { get; set; }

        [JsonProperty("адресСуд")]		
        public string адресСуд { get; set; }

        [JsonProperty("managerTitle")]		
        public string managerTitle { get; set; }

        /// <summary>
        /// Held alongside the single-string managerTitle and its case forms; the two are separate
        /// properties, and setting one does not update the other.
        /// </summary>
        [JsonProperty("managerTitles")]
        public ManagerTitles managerTitles { get; set; }

        [JsonProperty("isIOManager")]		
        public bool isIOManager { get; set; }

        [JsonProperty("managerTitleRodPad")]		
        public string managerTitleRodPad { get; set; }

        [JsonProperty("managerTitleTvorPad")]		
        public string managerTitleTvorPad { get; set; }

        [JsonProperty("датаРезолютивнойЧасти")]		
        public string датаРезолютивнойЧасти { get; set; }

        [JsonProperty("датаРезолютивнойЧастиАУ")]		
        public string датаРезолютивнойЧастиАУ { get; set; }

        /// <summary>
        /// Both foundation properties reuse FoundationInfo, each under its own JSON key. Either can
        /// be null when its key is absent from the JSON.
        /// </summary>
        [JsonProperty("типДокументаОснованияОВведенииПроцедуры")]		
        public FoundationInfo типДокументаОснованияОВведенииПроцедуры { get; set; }

        [JsonProperty("типДокументаОснованияУтвержденияАУ")]		
        public FoundationInfo типДокументаОснованияУтвержденияАУ { get; set; }

        [JsonProperty("росреестр")]		
        public ДанныеОРосреестре росреестр { get; set; }

        [JsonProperty("данныеОСмерти")]		
        public ДанныеОСмерти данныеОСмерти { get; set; }
    }
}
