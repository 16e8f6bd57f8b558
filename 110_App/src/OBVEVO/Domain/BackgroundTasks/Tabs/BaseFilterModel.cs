using Newtonsoft.Json;

namespace OBVEVO.Domain.BackgroundTasks.Tabs
{
    /// <summary>
    /// Базовый класс модели фильтра в представлениях
    /// </summary>
    public class BaseFilterModel
    {
        /// <summary>
        /// Количество описысваемых в запросах элементов
        /// </summary>
        [JsonProperty("limit")]
        public int Limit { get; set; }

        /// <summary>
        /// Смещение элементов для описания в запросах
        /// </summary>
        [JsonProperty("offset")]
        public int Offset { get; set; }
    }
}
