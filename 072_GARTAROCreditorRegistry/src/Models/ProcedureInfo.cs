using Newtonsoft.Json;
using System;

namespace GARTARO.CreditorRegistry.Models
{
    /// <summary>
    /// Информация о производстве для получения контекста.
    /// </summary>
    public class ProcedureInfo
    {
        /// <summary>
        /// Идентификатор производства в учётной системе.
        /// </summary>
        [JsonProperty("manProcId")]
        public Guid ManprocId { get; set; }

        /// <summary>
        /// Наименование должника.
        /// </summary>
        [JsonProperty("debtorName")]
        public string DebtorName { get; set; }

        /// <summary>
        /// ИНН должника.
        /// </summary>
        [JsonProperty("debtorINN")]
        public string DebtorINN { get; set; }

        /// <summary>
        /// ФИО АУ.
        /// </summary>
        [JsonProperty("managerName")]
        public string ManagerName { get; set; }

        /// <summary>
        /// Производство закрыто.
        /// </summary>
        [JsonProperty("isClosed")]
        public bool IsClosed { get; set; }

        /// <summary>
        /// Тип производства.
        /// </summary>
        [JsonProperty("procedureTypeName")]
        public string ProcedureTypeName { get; set; }
    }
}
