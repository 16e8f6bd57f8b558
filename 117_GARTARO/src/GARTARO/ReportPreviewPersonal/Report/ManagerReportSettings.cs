/*
 * Holds report-generation options as a flat settings object whose Cyrillic JsonProperty keys, not
 * the C# property names, set its JSON shape under Json.NET. Renaming a property does not change
 * payloads, but editing a key string stops existing JSON from filling that property. Flags missing
 * from the input stay false and strings stay null.
 */
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Report.Models.Settings;
using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report
{
    public class ManagerReportSettings
    {
        [JsonProperty("Тип_процедуры")]
        public string ProcedureTypeName { get; set; }
        [JsonProperty("Дата_печати_отчета")]
        public string PrintReportDate { get; set; }
        
        [JsonProperty("Расширенная_форма_ВУ_ОД")]
        public bool ExtendedForm { get; set; }
        
        [JsonProperty("Должник_ИП")]
        public bool DebtorIndividual { get; set; }
        
        /// <summary>
        /// Typed as an interface, so Json.NET can fill it only when a concrete type is supplied,
        /// for example through a converter or type-name handling.
        /// </summary>
        [JsonProperty("Параметры_иные_сведения")]
        public IOtherData OtherDataSettings { get; set; }
        
        [JsonProperty("Типовая_форма_для_РД")]
        public bool TypicalManagerReportFormRD { get; set; }
        
        [JsonProperty("Типовая_форма_для_РИ")]
        public bool TypicalManagerReportFormRI { get; set; }
        
        [JsonProperty("Есть_объекты_конкурсной_массы")]
        public bool KMObjectsExists { get; set; }
        
        [JsonProperty("Отображать_требования_за_реестром")]
        public bool ShowQuotaClaims { get; set; }
        
        [JsonProperty("Показывать_историю_продлений_процедуры")]
        public bool ShowProcedureContinueHistory { get; set; }
        
        [JsonProperty("Показывать_прочерки_в_таблицах")]
        public bool DashesInTablesReportAuIfEmpty { get; set; }

        [JsonProperty("Настройки_шрифта")]
        public string FontSettings { get; set; }
    }
}
