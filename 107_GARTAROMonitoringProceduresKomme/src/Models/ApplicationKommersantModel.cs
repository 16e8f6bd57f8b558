using Newtonsoft.Json;
using OBVEVO.Domain.Debtor.DebtorData;
using OBVEVO.Domain.Manager.ManagerData;
using OBVEVO.Domain.ManagerProcedure;
using System;

namespace GARTARO.MonitoringProcedures.KommersantMessages.Models
{
    /// <summary>
    /// Модель заявления.
    /// </summary>
    public class ApplicationKommersantModel
    {
        /// <summary>
        /// ID Процедуры.
        /// </summary>
        [JsonProperty("manprocId")]
        public Guid ManProcId { get; set; }

        /// <summary>
        /// Информация о процедуре.
        /// </summary>
        [JsonProperty("managerProcedure")]
        public ManagerProcedureInfo ManagerProcedure { get; set; }

        /// <summary>
        /// Информация об управляющем.
        /// </summary>
        [JsonProperty("manager")]
        public ManagerFullInfo Manager { get; set; }

        /// <summary>
        /// Информация о должнике.
        /// </summary>
        [JsonProperty("debtor")]
        public DebtorFullInfo Debtor { get; set; }

        /// <summary>
        /// Сообщение для печати.
        /// </summary>
        [JsonProperty("kommersantMessage")]
        public string KommersantMessage { get; set; }

        /// <summary>
        /// Имеется ли оцифрованная подпись у управляющего.
        /// </summary>
        [JsonProperty("isHasManagerSign")]
        public bool IsHasManagerSign { get; set; }

        /// <summary>
        /// Признак, налоговуй учет или бухгалтерский учет.
        /// </summary>
        [JsonProperty("reportingAccountingType")]
        public int ReportAccountingType { get; set; } = 1;
        
    }
}
