/*
 * Serves the tab's data requests through a single static IDAO chosen from the configured
 * connection type, and every public method forwards to it. The DAO property checks on each access
 * that the cached instance matches the current configuration and replaces it if not, so callers
 * never build a DAO themselves. GetDataByFilter expects the caller to have set ItemsTotalCount on
 * the query before calling it.
 */
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.DAO;
using GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Models;
using System;
using System.Collections.Generic;
using GARTARO.DBHelpers;

namespace GARTARO.MonitoringProcedures.EFRSB.IntroductionOfTheProcedure.Controllers
{
    /// <summary>
    /// Контроллер по работе с данными для сущностей типа процутура и сообщение ЕФРСБ
    /// </summary>
    public class IntroductionOfTheProcedureTabController
    {
        /// <summary>
        /// Shared by all calls of this static class; null until the first access through the DAO
        /// property.
        /// </summary>
        private static IDAO _dao;
        private static IDAO DAO
        {
            get
            {
                // Re-checked on every access so a change in the configured connection type swaps
                // in the matching implementation; an unknown type always fails the check and makes
                // GetDAO throw NotSupportedException.
                if (CheckDAO() == false)
                    _dao = GetDAO();
                return _dao;
            }
        }

        private static bool CheckDAO()
        {
            switch (DbConnectionUtils.GetConnectionTypeByConfig())
            {
                case "MA":
                    return _dao is MADAO;
                case "PG":
                    return _dao is DAO.BaseDAO;
                default:
                    return false;
            }
        }

        private static IDAO GetDAO()
        {
            switch (DbConnectionUtils.GetConnectionTypeByConfig())
            {
                case "MA":
                    return new MADAO();
                case "PG":
                    return new DAO.BaseDAO();
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Выборка по фильтру
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        public static List<TabItemInfo> GetDataByFilter(QueryInfo query)
        {
            // A zero total skips the database round trip and returns an empty list.
            if (query.ItemsTotalCount == 0)
                return new List<TabItemInfo>();
            // Resets a paging offset that points past the end, changing the caller's query object:
            // with 15 items and Offset 40 the offset becomes 0 and the first page is read; an
            // Offset equal to the total is kept.
            if (query.ItemsTotalCount < query.FilterModel.Offset)
                query.FilterModel.Offset = 0;
            return DAO.GetTabItems(query);
        }

        /// <summary>
        /// Выборка количества эл. по фильтру
        /// </summary>
        /// <param name="query">Контейнер фильтров</param>
        /// <returns></returns>
        public static long GetItemsTotalCountByFilter(QueryInfo query)
        {
            return DAO.GetItemsTotalCount(query);
        }

        public static long GetCountPublicationsForProcessing(QueryInfo query)
        {
            return DAO.GetCountPublicationsForProcessing(query);
        }

        /// <summary>
        /// Получить данные об одном сообщении
        /// </summary>
        /// <param name="query"></param>
        /// <param name="claimId"></param>
        /// <returns></returns>
        public static TabItemInfo GetTabItem(QueryInfo query, Guid claimId)
        {
            return DAO.GetTabItem(query, claimId);
        }

        /// <summary>
        /// Получить полный список идентификаторов
        /// </summary>
        /// <param name="query"></param>
        /// <returns></returns>
        public static List<Guid> GetTotalListIds(QueryInfo query)
        {
            return DAO.GetTotalListIds(query);
        }
    }
}
