using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.ProcedureList.Controllers {
    public interface IProcedureListController {
        /// <summary>
        /// Получение количества процедур по фильтру query
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Количество процедур</returns>
        int GetCount(ProcedureListQuery query);

        /// <summary>
        /// Получение списка процедур
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Список процедур</returns>
        IEnumerable<DataProcedureInfo> GetProcedures(ProcedureListQuery query);

        /// <summary>
        /// Получение словаря регионов
        /// </summary>
        /// <returns>Словарь, где ключ - это код региона, значение - название региона.</returns>
        Dictionary<int, string> GetRegions();

        /// <summary>
        /// Получение списка идентификаторов рабочих групп к которым нет доступа у текущего пользователя
        /// </summary>
        /// <returns>Список идентификаторов рабочих групп, к которым нет доступа</returns>
        IEnumerable<int> GetProjectGroupsNoAccess();

        /// <summary>
        /// Passes isClosed through; the bridge is called only when it is true, so the closed-status
        /// check must happen before calling this.
        /// </summary>
        void FixSettingsIfClosedProcedure(bool isClosed);
    }
}
