using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Мотель процедуры, идентификатора должника, идентификатора менеджера, должника и менеджера
    /// </summary>
    public class ProcedureModel
    {
        /// <summary>
        /// Идентификатор процедуры в АМОД
        /// </summary>
        [JsonProperty("manprocId")]
        public string ManprocId { get; set; } = string.Empty;

        /// <summary>
        /// Идентификатор должника в АМОД
        /// </summary>
        [JsonProperty("debtorId")]
        public string DebtorId { get; set; } = string.Empty;

        /// <summary>
        /// Идентификатор менеджера в АМОД
        /// </summary>
        [JsonProperty("managerId")]
        public string ManagerId { get; set; } = string.Empty;

        /// <summary>
        /// Данные должника
        /// </summary>
        [JsonProperty("debtorProcedure")]
        public DebtorInfoModel DebtorProcedure { get; set; } = new DebtorInfoModel();

        /// <summary>
        /// Данные менеджера
        /// </summary>
        [JsonProperty("manager")]
        public ManagerInfoModel Manager { get; set; } = new ManagerInfoModel();
    }
}
