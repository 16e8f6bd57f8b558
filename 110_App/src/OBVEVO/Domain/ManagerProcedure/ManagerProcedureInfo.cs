/*
 * Procedure details bound to Russian-keyed JSON: court and procedure names in several cases, key
 * dates, the manager's title forms, the foundation documents for opening the procedure and
 * approving the manager, and optional ДанныеОРосреестре and ДанныеОСмерти blocks. FoundationInfo,
 * declared alongside, describes one foundation document with its type, the case forms of its name
 * and the court names.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.ManagerProcedure
{
    [Serializable]
    public class ManagerProcedureInfo
    {
        /// <summary>
        /// These dates and the number are typed object, so they hold whatever Newtonsoft makes of
        /// the JSON token: a string, a number, null, or a DateTime when a string looks like a date
        /// under default settings; callers must check the runtime type before use.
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
        /// Structured case forms of the title; managerTitle and its RodPad and TvorPad variants are
        /// separate strings, and nothing keeps them in step with this object.
        /// </summary>
        [JsonProperty("managerTitles")]
        public ManagerTitles managerTitles { get; set; }
        /// <summary>
        /// A missing isIOManager key deserializes as false.
        /// </summary>
        [JsonProperty("isIOManager")]
        public bool isIOManager { get; set; }
        [JsonProperty("managerTitleRodPad")]
        public string managerTitleRodPad { get; set; }
        [JsonProperty("managerTitleTvorPad")]
        public string managerTitleTvorPad { get; set; }
        /// <summary>
        /// These two dates are plain strings, unlike the object-typed dates above, so their format
        /// is whatever the source sends.
        /// </summary>
        [JsonProperty("датаРезолютивнойЧасти")]
        public string датаРезолютивнойЧасти { get; set; }
        [JsonProperty("датаРезолютивнойЧастиАУ")]
        public string датаРезолютивнойЧастиАУ { get; set; }

        [JsonProperty("типДокументаОснованияОВведенииПроцедуры")]
        public FoundationInfo типДокументаОснованияОВведенииПроцедуры { get; set; }

        [JsonProperty("типДокументаОснованияУтвержденияАУ")]
        public FoundationInfo типДокументаОснованияУтвержденияАУ { get; set; }

        /// <summary>
        /// Both nested blocks stay null when their keys are absent.
        /// </summary>
        [JsonProperty("росреестр")]
        public ДанныеОРосреестре росреестр { get; set; }

        [JsonProperty("данныеОСмерти")]
        public ДанныеОСмерти данныеОСмерти { get; set; }
    }

    [Serializable]
    public class FoundationInfo
    {
        /// <summary>
        /// Holds the enum value only; the case texts below are separate JSON strings, not derived
        /// from it through DocumentOnInproductionProcedureHelper.
        /// </summary>
        [JsonProperty("типДокумента")]
        public DocumentOnInproductionProcedure FoundationType { get; set; }

        [JsonProperty("видОпределенияИмПадеж")]
        public string FoundationTypeTextNominative { get; set; }

        [JsonProperty("видОпределенияРодПадеж")]
        public string FoundationTypeTextGenitive { get; set; }

        [JsonProperty("видОпределенияТворитПадеж")]
        public string FoundationTypeTextAblative { get; set; }

        [JsonProperty("наименованиеСуда")]
        public string CourtName { get; set; }

        [JsonProperty("наименованиеСудаРодПадеж")]
        public string CourtNameGenitive { get; set; }

    }
}
