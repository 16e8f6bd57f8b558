using Newtonsoft.Json;
using OBVEVO.Domain.ManagerProcedure;
namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Объект фактов в отношении АУ из текста сообщений
    /// </summary>
    public class AssignFoundation
    {
        /// <summary>
        /// Тип документа-основания
        /// </summary>
        [JsonProperty("foundationType")]
        public DocumentOnInproductionProcedure FoundationType { get; set; }
        /// <summary>
        /// Дата судебного акта
        /// </summary>
        [JsonProperty("docDate")]
        public string DocDate { get; set; }
        /// <summary>
        /// Дата принятия резолютивной части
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
