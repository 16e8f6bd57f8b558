using GARTARO.MonitoringProcedures.Seed.Enums;
using GARTARO.MonitoringProcedures.Seed.Models;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.ProcedureList.DataModels
{
    /// <summary>
    /// The tab fills manager, procedure type, closed state, paging and exclusion filters from
    /// settings and the page request on every load.
    /// </summary>
    public class ProcedureListQuery : BaseFilterModel
    {
        /// <summary>
        /// Дата начала процедуры
        /// </summary>
        public DateTime? ProcedureStartSearch { get; set; }
        /// <summary>
        /// Дата следующего судебного заседания
        /// </summary>
        public DateTime? NextSessionDateSearch { get; set; }
        /// <summary>
        /// Регион должника
        /// </summary>
        public string RegionSearch { get; set; }
        /// <summary>
        /// Сортировка по имени процедуры
        /// По умолчанию это сортировка по умолчанию, если не указано иное
        /// </summary>
        public SortOrder SortByProcedureName { get; set; }
        /// <summary>
        /// Сортировка по дате начала процедуры
        /// </summary>
        public SortOrder SortByProcedureStart { get; set; }
        /// <summary>
        /// Сортировка по дате следующего судебного заседания
        /// </summary>
        public SortOrder SortByNextSessionDate { get; set; }
        /// <summary>
        /// Id групп проектов (справочник jobg) которые нужно исключить
        /// </summary>
        public IEnumerable<int> ExcludeProjectGroups { get; set; }
        /// <summary>
        /// Поиск по наименованию процедуры
        /// </summary>
        public string ProcedureNameSearch { get; set; }
        /// <summary>
        /// Поиск по номеру дела.
        /// </summary>
        public string CaseNumberSearch { get; set; }
    }
}
