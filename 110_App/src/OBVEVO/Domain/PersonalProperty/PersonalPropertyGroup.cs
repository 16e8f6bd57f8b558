using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty
{
    /// <summary>
    /// A group of property items; a higher ReportOrderBy puts the group higher in the report.
    /// </summary>
    public class PersonalPropertyGroup
    {
        /// <summary>
        /// Идентификатор группы
        /// </summary>
        [JsonProperty("groupId")]
        public Guid GroupId { get; set; }
        /// <summary>
        /// Название группы
        /// </summary>
        [JsonProperty("groupTitle")]
        public string Title { get; set; }
        /// <summary>
        /// При выводе в отчет значимость группы
        /// Чем выше значение, тем выше группа в списке приоритетов
        /// </summary>
        public int ReportOrderBy { get; set; }

        /// <summary>
        /// Является ли эта группа созданной впервые или присутствует в БД
        /// </summary>
        public bool IsCustom { get; set; }
    }
}
