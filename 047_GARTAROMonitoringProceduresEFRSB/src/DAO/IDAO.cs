using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.DAO
{
    /// <summary>
    /// Методы получения данных о процедурах и сообщениях ЕФРСБ
    /// </summary>
    internal interface IDAO
    {
        /// <summary>
        /// Получить одну строку
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <param name="id">Идентификатор</param>
        /// <returns></returns>
        TabItemInfo GetTabItem(QueryInfo query, Guid id);
        /// <summary>
        /// Получить список строк
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        List<TabItemInfo> GetTabItems(QueryInfo query);
        /// <summary>
        /// Получить список идентификаторов
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        List<Guid> GetTotalListIds(QueryInfo query);
        /// <summary>
        /// Получить количество строк
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        long GetItemsTotalCount(QueryInfo query);
        /// <summary>
        /// Получить количество процедур без сообщений
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        long GetCountPublicationsForProcessing(QueryInfo query);
    }
}
