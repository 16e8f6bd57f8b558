/*
 * Reads generation options from JSON whose English keys differ from the Russian property names,
 * e.g. the key "isExtraDataNeeded" fills Расширенная_форма and "name" fills Тип_процедуры. Flags
 * absent from the input stay false.
 */
using Newtonsoft.Json;

namespace GARTARO.ReportPreviewPersonal.Report
{
	public class Параметры_генерации_отчета_АУ
	{
        [JsonProperty("name")]
        public string Тип_процедуры { get; set; }

        [JsonProperty("reportPrintDate")]
        public string Дата_печати_отчета { get; set; }

        [JsonProperty("isExtraDataNeeded")]
        public bool Расширенная_форма { get; set; }
        
        [JsonProperty("isIndividual")]
        public bool Должник_ИП { get; set; }
        
        [JsonProperty("showDependentsSection")]
        public bool Показать_раздел_иждивенцы { get; set; }
        
        [JsonProperty("showLivingWageSection")]
        public bool Показать_раздел_выплаты_ПМ { get; set; }
	}
}
