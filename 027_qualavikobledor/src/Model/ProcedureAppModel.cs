using Newtonsoft.Json;

namespace qualavik.obledor.Model
{
    /// <summary>
    /// Данные процедуры, идентификатора, должника и менеджера
    /// </summary>
    public class ProcedureAppModel:ProcedureModel
    {
        /// <summary>
        /// Главная процедура
        /// </summary>
        [JsonProperty("isMain")]
        public bool IsMain { get; set; }

        /// <summary>
        /// Имущество переполняет залог
        /// </summary>
        [JsonProperty("isColletral")]
        public bool IsColletral { get; set; }

        /// <summary>
        /// На вкладах(счетах) должника имеются денежные средства
        /// </summary>
        [JsonProperty("isDeposit")]
        public bool IsDeposit { get; set; }
            
        /// <summary>
        /// В рамках дела направлялось заявление об УТК
        /// </summary>
        [JsonProperty("isUTK")]
        public bool IsUTK { get; set; }

        /// <summary>
        /// В конкурсной массе имеется вознаграждение
        /// </summary>
        [JsonProperty("isReward")]
        public bool IsReward { get; set; }

        /// <summary>
        /// В конкурсной массе имеются конфискованное имущество
        /// </summary>
        [JsonProperty("isConfiscatedHouse")]
        public bool IsConfiscatedHouse { get; set; }

        /// <summary>
        /// Комментарий
        /// </summary>
        [JsonProperty("comment")]
        public string Comment { get; set; } = string.Empty;
    }
}
