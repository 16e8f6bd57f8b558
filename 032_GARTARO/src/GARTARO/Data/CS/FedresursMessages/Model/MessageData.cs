using Newtonsoft.Json;

namespace GARTARO.Data.CS.FedresursMessages.Model
{
    /// <summary>
    /// Сопоставленные факты
    /// </summary>
    public class MessageData
    {
        /// <summary>
        /// Сообщение
        /// </summary>
        [JsonProperty("message")]
        public Message Message { get; set; }
        /// <summary>
        /// Арбитражный управляющий
        /// </summary>
        [JsonProperty("manager")]
        public Manager Manager { get; set; }
        /// <summary>
        /// Должник
        /// </summary>
        [JsonProperty("debtor")]
        public Debtor Debtor { get; set; }
        /// <summary>
        /// Процедура
        /// </summary>
        [JsonProperty("procedure")]
        public Procedure Procedure { get; set; }
        /// <summary>
        /// СРО управляющего
        /// </summary>
        [JsonProperty("managerSRO")]
        public ManagerSRO ManagerSRO { get; set; }
        /// <summary>
        /// Номер дела в суде
        /// </summary>
        [JsonProperty("courtCaseNumber")]
        public string CourtCaseNumber { get; set; }
        /// <summary>
        /// Суд
        /// </summary>
        [JsonProperty("court")]
        public Court Court { get; set; }
        /// <summary>
        /// Основание введения процедуры: Тип документа-основания, Наименование суда в родительном падеже
        /// </summary>
        [JsonProperty("beginFoundation")]
        public BeginFoundation BeginFoundation { get; set; }
        /// <summary>
        /// Инфо об установлении реквизита AssignDate
        /// </summary>
        [JsonProperty("assignFoundation")]
        public AssignFoundation AssignFoundation { get; set; }
        /// <summary>
        /// Дата закрытия реестра
        /// </summary>
        [JsonProperty("registryClose")]
        public RegistryClose RegistryClose { get; set; }
        /// <summary>
        /// Дата и время следующего судебного заседания
        /// </summary>
        [JsonProperty("nextSession")]
        public NextSession NextSession { get; set; }
    }
}
