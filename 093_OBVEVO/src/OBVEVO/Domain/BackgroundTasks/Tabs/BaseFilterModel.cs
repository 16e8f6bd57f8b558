using Newtonsoft.Json;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Фильтр вкладки.
    /// </summary>
    public class BaseFilterModel
    {
        /// <summary>
        /// Кол-во записей, которое нужно вернуть.
        /// </summary>
        [JsonProperty("limit")]
        public int Limit { get; set; }


        /// <summary>
        /// Данные извлекаются с определенной позиции.
        /// Например, если Offset 50 то данные начнут извлекаться с 50 позиции.
        /// </summary>
        [JsonProperty("offset")]
        public int Offset { get; set; }
    }
}
