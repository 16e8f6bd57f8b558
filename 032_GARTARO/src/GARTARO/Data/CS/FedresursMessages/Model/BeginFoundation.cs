using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Основание введения процедуры
    /// </summary>
    public class BeginFoundation
    {
        /// <summary>
        /// Объект "Тип документа-основания"
        /// </summary>
        [JsonProperty("foundationType")]
        public DocumentOnInproductionProcedure FoundationType { get; set; }
        /// <summary>
        /// Дата документа
        /// </summary>
        [JsonProperty("docDate")]
        public string DocDate { get; set; }
        /// <summary>
        /// Дата принятия резолютивной части решения/постановления (дата объявления резолютивной части)
        /// </summary>
        [JsonProperty("resoluteDate")]
        public string ResoluteDate { get; set; }
        /// <summary>
        /// Наименование суда в родительном падеже
        /// </summary>
        [JsonProperty("courtNameGenitive")]
        public string CourtNameGenitive { get; set; }
    }
}
