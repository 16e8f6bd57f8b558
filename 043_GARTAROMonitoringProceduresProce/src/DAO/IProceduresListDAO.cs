using GARTARO.MonitoringProcedures.ProcedureList.DataModels;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.ProcedureList.DAO {
    /// <summary>
    /// Data source for the list, picked by the controller from the configured database type.
    /// </summary>
    internal interface IProceduresListDAO {
        /// <summary>
        /// Получение количества процедур по фильтру query
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Количество процедур</returns>
        int GetProcedureListCount(ProcedureListQuery query);

        /// <summary>
        /// Получение списка процедур
        /// </summary>
        /// <param name="query">Фильтр</param>
        /// <returns>Список процедур</returns>
        IEnumerable<DataProcedureInfo> GetProcedureList(ProcedureListQuery query);

        /// <summary>
        /// Получение списка идентификаторов рабочих групп к которым нет доступа у текущего пользователя
        /// </summary>
        /// <returns>Список идентификаторов рабочих групп, к которым нет доступа</returns>
        IEnumerable<int> GetProjectGroupsWithNoAccess(Guid userId);
    }
}
