using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.MassReport.CreditorSent
{
    /// <summary>
    /// Содержимое данных требуемых для контроллера
    /// </summary>
    public class CreditorSentContent
    {
        #region Properties

        /// <summary>
        /// Тема рассылки
        /// </summary>
        [JsonProperty("messageSubject")]
        public String MessageSubject { get; set; }


        /// <summary>
        /// Текст рассылки
        /// </summary>
        [JsonProperty("messageText")]
        public String MessageText { get; set; }


        /// <summary>
        /// Наименование процедуры
        /// </summary>
        [JsonProperty("procedureName")]
        public String ProcedureName { get; set; }


        /// <summary>
        /// Имя юере
        /// </summary>
        [JsonProperty("managerName")]
        public String ManagerName { get; set; }

        /// <summary>
        /// Email юере
        /// </summary>
        [JsonProperty("managerEmail")]
        public String ManagerEmail { get; set; }


        /// <summary>
        /// Есть ли у юера подпись
        /// </summary>
        [JsonProperty("hasManagerSign")]
        public Boolean HasManagerSign { get; set; }


        /// <summary>
        /// Общее кол-во записей рассылок
        /// </summary>
        [JsonProperty("totalCount")]
        public Int32 TotalCount { get; set; }


        /// <summary>
        /// Кредиторы для отправки
        /// </summary>
        [JsonProperty("creditorList")]
        public List<SentReportCreditor> CreditorList { get; set; }
        #endregion
    }
}
