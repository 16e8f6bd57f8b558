using Newtonsoft.Json;

namespace GARTARO.Data.CS.Maintenance.Models
{
    /// <summary>
    /// Формат запроса списка процедур на удаление из браузера.
    /// </summary>
    public class DeleteProcedureViewQuery
    {
        /// <summary>
        /// Смещение вьюхи.
        /// </summary>
        [JsonProperty("offset")]
        public int Offset { get; set; }

        /// <summary>
        /// Количество строчек в одной странице.
        /// </summary>
        [JsonProperty("limit")]
        public int Limit { get; set; }


        /// <summary>
        /// Сортировка наименования процедуры.
        /// </summary>
        [JsonProperty("sortProcedureName")]
        public string SortProcedureName { get; set; }

        /// <summary>
        /// Сортировка даты начала дела о банкротстве.
        /// </summary>
        [JsonProperty("sortProcedureStartDate")]
        public string SortProcedureStartDate { get; set; }

        /// <summary>
        /// Сортировка даты закрытия дела АМР.
        /// </summary>
        [JsonProperty("sortAmaProcedureCloseDate")]
        public string SortAmaProcedureCloseDate { get; set; }

        /// <summary>
        /// Сортировка даты перехода на учет АМР.
        /// </summary>
        [JsonProperty("sortAmaProcedureSwitchDate")]
        public string SortAmaProcedureSwitchDate { get; set; }
    }
}
