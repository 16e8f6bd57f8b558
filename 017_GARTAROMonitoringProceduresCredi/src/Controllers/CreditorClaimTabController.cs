/*
 * Static entry point for the creditor-claim tab. Apart from a fixed confirmation text, the public
 * methods forward a QueryInfo or claim id to a data-access object and return its result unchanged.
 * GetDataByFilter is the exception: it short-circuits on an empty total and clamps the page offset
 * first. The data-access object is picked by the configured connection type and held in one static
 * field shared by all callers.
 */
namespace GARTARO.MonitoringProcedures.CreditorClaim.Controllers
{
    using System;
    using System.Collections.Generic;
    using DAO;
    using GARTARO.DBHelpers;
    using GARTARO.MonitoringProcedures.CreditorClaim.Interfaces;
    using GARTARO.MonitoringProcedures.CreditorClaim.Models;


    /// <summary>
    /// Контроллер вкладки
    /// </summary>
    public class CreditorClaimTabController
    {
        private static IDAOCreditorClaimTab _dao;
        /// <summary>
        /// Checked on every access, so a change of the configured connection type between calls
        /// replaces the cached object. An unknown type makes CheckDAO return false, and GetDAO then
        /// throws NotImplementedException.
        /// </summary>
        private static IDAOCreditorClaimTab DAO
        {
            get
            {
                if (!CheckDAO())
                    _dao = GetDAO();
                return _dao;
            }
        }

        private static bool CheckDAO()
        {
            switch (DbConnectionUtils.GetConnectionTypeByConfig())
            {
                case "MA":
                    return _dao is MADAOCreditorClaimTab;
                case "PG":
                    return _dao is PGDAOCreditorClaimTab;
                default:
                    return false;
            }
        }

        private static IDAOCreditorClaimTab GetDAO()
        {
            switch (DbConnectionUtils.GetConnectionTypeByConfig())
            {
                case "MA":
                    return new MADAOCreditorClaimTab();
                case "PG":
                    return new PGDAOCreditorClaimTab();
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Relies on query.ItemsTotalCount already holding the filtered count and does not fetch it
        /// itself. With total 15 and offset 20, the offset is reset to 0 and the first page is
        /// returned; an offset equal to the total is kept.
        /// </summary>
        public static List<TabItemInfo> GetDataByFilter(QueryInfo query)
        {
            if (query.ItemsTotalCount == 0)
                return new List<TabItemInfo>();
            else
            {
                if (query.ItemsTotalCount < query.FilterModel.Offset)
                    query.FilterModel.Offset = 0;
                return DAO.GetTabItems(query);
            }
        }

        public static long GetItemsTotalCountByFilter(QueryInfo query)
        {
            return DAO.GetItemsTotalCount(query);
        }

        public static long GetCountAboutReceiving(QueryInfo query)
        {
            return DAO.GetCountAboutReceiving(query);
        }

        public static long GetCountAboutInclusion(QueryInfo query)
        {
            return DAO.GetCountAboutInclusion(query);
        }

        public static void SetDeniedInclusionInRegister(Guid claimId)
        {
            DAO.SetDeniedInclusionInRegister(claimId);
        }

        public static List<Guid> GetTotalListClaimId(QueryInfo query, bool isCreditorsDemandRegistered)
        {
            return DAO.GetTotalListClaimId(query, isCreditorsDemandRegistered);
        }

        public static TabItemInfo GetTabItem(QueryInfo query, Guid claimId)
        {
            return DAO.GetTabItem(query, claimId);
        }

        /// <summary>
        /// Fixed confirmation text that asks whether to mark the claim as denied inclusion in the
        /// register and warns that it will leave the list.
        /// </summary>
        public static string GetDeniedInclusionInRegisterText()
        {
            return "Вы действительно хотите отметить требование как отказанное во включении в реестр? После подтверждения оно исчезнет из списка.\n\nПродолжить?";
        }
    }
}
