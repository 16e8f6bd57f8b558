using Newtonsoft.Json;

namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Класс дла формирования JSON сообщения.
    /// </summary>
    public class RegionModel
    {
        /// <summary>
        /// Код региона.
        /// </summary>
        [JsonProperty("code")]
        public string Code => RegionInfo?.EfrsbRegionCode ?? string.Empty;

        /// <summary>
        /// Наименование региона.
        /// </summary>
        [JsonProperty("name")]
        public string Name => RegionInfo?.EfrsbRegionName ?? RegionInfo?.Name ?? string.Empty;

        /// <summary>
        /// Сведения о регионе.
        /// </summary>
        [JsonIgnore]
        private OBVEVO.Data.RegionInfo RegionInfo { get; set; }

        #region Конструкторы

        /// <summary>
        /// Создание экземпляра класса оболочки RegionInfo.
        /// </summary>
        /// <param name="messageType">Сведения о регионе.</param>
        public RegionModel(OBVEVO.Data.RegionInfo messageType)
        {
            // A null region is allowed; Code and Name then fall back to empty strings.
            RegionInfo = messageType;
        }

        #endregion
    }
}
