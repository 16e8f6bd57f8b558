using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace GARTARO.Data.CS.UserActionLog.Models
{
    /// <summary>
    /// Модель для передачи на клиент-сервер для выгрузки журнала действий пользователей.
    /// </summary>
    public class ExportUserActionLogModel
    {
        /// <summary>
        /// Начало периода.
        /// </summary>
        [JsonProperty("periodStart")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PeriodStart { get; set; }
        
        /// <summary>
        /// Конец периода.
        /// </summary>
        [JsonProperty("periodEnd")]
        [JsonConverter(typeof(DateConverter))]
        public DateTime PeriodEnd { get; set; }
        
        /// <summary>
        /// Разделы, по которым запрашиваем информацию.
        /// </summary>
        [JsonProperty("chapters")]
        public List<Chapter> Chapters { get; set; }

        /// <summary>
        /// Процедуры, по которым запрашиваем информацию.
        /// </summary>
        [JsonProperty("procedures")]
        public List<Guid> ProcedureGuids { get; set; }
    }

    /// <summary>
    /// Модель раздела.
    /// </summary>
    public class Chapter
    {
        /// <summary>
        /// Название.
        /// </summary>
        [JsonProperty("name")]
        public string Name { get; set; }
        
        /// <summary>
        /// Статус, отвечающий за то, в какие колонки отчета разложить информацию.
        /// </summary>
        [JsonProperty("isChecked")]
        public bool IsChecked { get; set; }
    }
}
