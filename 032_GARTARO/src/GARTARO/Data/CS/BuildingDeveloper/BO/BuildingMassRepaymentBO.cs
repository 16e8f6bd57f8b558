/*
 * Drives mass repayment of creditor claims for one procedure. The constructor loads, once, the
 * open root claims whose group has not been repaid, and every other method works from that
 * snapshot. GetBuildings and GetClaimsCountOfBuilding describe what can be repaid, and the two
 * CreateBuildingRepayments methods pick claims by id or by building. CreateMassRepayments then
 * turns those claims into history rows, numbered after each building's stored maximum, and inserts
 * them together. The snapshot is not reloaded after inserting, so fresh state needs a new
 * instance.
 */
using System;
using System.Collections.Generic;
using OBVEVO.Data;
using GARTARO.Data.CS.BuildingDeveloper.Model;
using GARTARO.Data.CS.BuildingDeveloper.Mapping;
using System.Data;
using System.Linq;

namespace GARTARO.Data.CS.BuildingDeveloper.BO
{
    public class BuildingMassRepaymentBO
    {
        private readonly global::App.DataExchange.CreditorClaimAccess _creditorDAO;
        private readonly global::BuildingData.BuildingAccess _buildingDAO;
        private readonly global::App.Reporting.Meetings.CreditorHistoryAccess _creditorClaimHistoryDAO;
        /// <summary>
        /// Holds the group ids of root claims that already have history; the same id can repeat.
        /// </summary>
        private readonly Guid[] _repaymentIds;
        /// <summary>
        /// Holds the open claims left after dropping those whose group is in _repaymentIds;
        /// ungrouped claims always stay.
        /// </summary>
        private readonly CreditorRegistryDS.CreditorClaimRow[] _notPaidclaims;
        private readonly Guid _manprocId;
        private readonly IDbConnection _conn;

        /// <summary>
        /// Constructor
        /// </summary>
        public BuildingMassRepaymentBO(IDbConnection conn, Guid manprocId)
        {
            _conn = conn;
            _manprocId = manprocId;
            _creditorDAO = new global::App.DataExchange.CreditorClaimAccess(conn);
            _buildingDAO = new global::BuildingData.BuildingAccess(conn);
            _creditorClaimHistoryDAO = new global::App.Reporting.Meetings.CreditorHistoryAccess(conn);

            // This must run before the filter below, which reads _repaymentIds.
            _repaymentIds = _creditorDAO.GetRepaidClaimGroupIds(_manprocId);

            var model = _creditorDAO.GetOpenCreditorClaims(_manprocId);
            //Не погашенные требования, с суммой на объект, которые не находится в погашении.
            _notPaidclaims = model.CreditorClaim.Where(claim => claim.Isclaim_group_idNull() ||
                                                                       !_repaymentIds.Contains(claim.claim_group_id)).ToArray();



        }
        /// <summary>
        /// Получить список объектов строительства по идентификатору процедуры
        /// </summary>
        /// <returns></returns>
        public IEnumerable<Building> GetBuildings()
        {
            // A building is returned only if some claim in the snapshot points to it; the
            // procedure's other buildings are dropped.
            var buildingRows = _buildingDAO.GetBuildingsByManprocId(_manprocId).Building.Where(g => _notPaidclaims.Any(claimInfo => g.building_id == claimInfo.building_id)).AsEnumerable();
            return buildingRows.Select(s => BuildingMapper.Map(s));
        }

        /// <summary>
        /// Получить кол-во требований объекта строительства по идентификатору объекта
        /// </summary>
        /// <param name="buildingId"></param>
        /// <returns></returns>
        public Int32 GetClaimsCountOfBuilding(Guid buildingId)
        {
            // Claims that share a group id count once, matching CreateMassRepayments, which writes
            // one history row per group.
            var claimsGroupedByRootId = _notPaidclaims
                .Where(g => !g.Isclaim_group_idNull() && g.building_id == buildingId)
                .GroupBy(claim => claim.claim_group_id);
            // For example, a building with 3 ungrouped claims and 4 grouped claims in 2 groups
            // gives 3 + 2 = 5.
            return _notPaidclaims.Count(g => g.Isclaim_group_idNull() && g.building_id == buildingId) + claimsGroupedByRootId.Count();
        }

        /// <summary>
        /// Создание погашений по идентификаторам требований
        /// </summary>
        /// <param name="claimsIds">Идентификаторы требований, по которым выполняется погашение</param>
        /// <param name="claimInfo">Информация о погашении</param>
        public void CreateBuildingRepaymentsByClaimIds(IEnumerable<Guid> claimsIds, CreditorClaimHistory claimInfo)
        {
            // Ids not in the snapshot are ignored. Ordering by number_line fixes the order in
            // which new line numbers are handed out.
            var claims = _notPaidclaims.Where(claim => claimsIds.Contains(claim.claim_id)).OrderBy(g => g.number_line);
            CreateMassRepayments(claims, claimInfo);
        }

        /// <summary>
        /// Создание погашенный по идентификатору объекта строительства
        /// </summary>
        /// <param name="buildingId"></param>
        /// <param name="claimInfo"></param>
        public void CreateBuildingRepaymentsByBuildingId(Guid buildingId, CreditorClaimHistory claimInfo)
        {
            var claims = _notPaidclaims.Where(g => g.building_id == buildingId).OrderBy(g => g.number_line);
            CreateMassRepayments(claims, claimInfo);
        }

        /// <summary>
        /// Создать массовые погашения
        /// </summary>
        /// <param name="claims"></param>
        /// <param name="claimInfo"></param>
        public void CreateMassRepayments(IEnumerable<CreditorRegistryDS.CreditorClaimRow> claims, 
            CreditorClaimHistory claimInfo)
        {
            var dataset = new CreditorRegistryDS();
            // Holds the highest stored line number for each building in claims; it is updated in
            // place, so numbering keeps going across both branches below.
            var maxNumberOfLine = GetMaxNumberLine(claims);

            // The claims are split into ungrouped ones (key true) and grouped ones (key false),
            // and both branches draw line numbers from the same counters.
            foreach (var claimsGroupedByIsclaimGroupIdIsNull in claims.GroupBy(g => g.Isclaim_group_idNull()))
            {
                if (claimsGroupedByIsclaimGroupIdIsNull.Key)
                {
                    foreach (var claimInfoForClaimGroup in claimsGroupedByIsclaimGroupIdIsNull)
                    {
                        var numberLine = 1L;
                        if (maxNumberOfLine.ContainsKey(claimInfoForClaimGroup.building_id))
                            numberLine = ++maxNumberOfLine[claimInfoForClaimGroup.building_id];
                        CreateCreditorClaimHistoryFromClaimRow(dataset, claimInfoForClaimGroup, claimInfo, numberLine);
                    }
                }
                else
                {
                    // Only the first claim of each group gets a history row, carrying that claim's
                    // id, building and building_sum.
                    foreach (var claimInfoGroupedByRootId in claimsGroupedByIsclaimGroupIdIsNull.GroupBy(claim => claim.claim_group_id))
                    {
                        var claimInfoForClaimGroup = claimInfoGroupedByRootId.First();
                        var numberLine = 1L;
                        if (maxNumberOfLine.ContainsKey(claimInfoForClaimGroup.building_id))
                            numberLine = ++maxNumberOfLine[claimInfoForClaimGroup.building_id];
                        CreateCreditorClaimHistoryFromClaimRow(dataset, claimInfoForClaimGroup, claimInfo, numberLine);
                    }
                }
            }

            // All rows built above are stored in one transaction.
            _creditorClaimHistoryDAO.InsertClaimHistories(dataset);
        }

        /// <summary>
        /// Отправить статистики массовых погашений требований(по построенным объектам('Массовое погашение по объекту'))
        /// </summary>
        public void SendDatamartStatisticsRepaymentByBuilding()
        {

            Interop.Datamart.DMStatisticSections statisticSection =
                Interop.Datamart.DMStatisticSections.DMDevRegMassRepayByObj;

            // The two Send methods differ only in the statistics section they pass for the
            // procedure.
            Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(_conn, _manprocId,
                statisticSection, null);
        }

        /// <summary>
        /// Отправить статистики массовых погашений требований (по требованиям)
        /// </summary>
        public void SendDatamartStatisticsRepaymentByClaims()
        {

            Interop.Datamart.DMStatisticSections statisticSection =
                Interop.Datamart.DMStatisticSections.DMDevRegMassRepayByClaims;

            Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(_conn, _manprocId,
                statisticSection, null);
        }


        /// <summary>
        /// Создать строку погашения по требованию
        /// </summary>
        /// <param name="claimsHistory"></param>
        /// <param name="claimRow"></param>
        /// <param name="repayment"></param>
        /// <param name="numberLine"></param>
        private void CreateCreditorClaimHistoryFromClaimRow(CreditorRegistryDS claimsHistory, CreditorRegistryDS.CreditorClaimRow claimRow, CreditorClaimHistory repayment, long numberLine)
        {
            // The shared repayment data is mapped first, and the per-claim fields below then
            // overwrite it: a new hist_id, the claim id, the line number, the claim's building_sum
            // as the paid sum, and percent 1.
            var creditorClaimHistoryRow = claimsHistory.CreditorClaimHistory.NewCreditorClaimHistoryRow();
            CreditorClaimHistoryMapper.Map(repayment, creditorClaimHistoryRow);
            creditorClaimHistoryRow.hist_id = Guid.NewGuid();
            creditorClaimHistoryRow.claim_id = claimRow.claim_id;
            // The long counter is narrowed to int here.
            creditorClaimHistoryRow.number_line = (int)numberLine;
            creditorClaimHistoryRow.sum_paid = claimRow.building_sum;
            creditorClaimHistoryRow.percent = 1;
            // Pointing root_id at the row's own hist_id makes each new row the start of its own
            // history chain.
            creditorClaimHistoryRow.root_id = creditorClaimHistoryRow.hist_id;
            claimsHistory.CreditorClaimHistory.AddCreditorClaimHistoryRow(creditorClaimHistoryRow);
        }

        /// <summary>
        /// Получить максимальные номера п/п погашения
        /// </summary>
        /// <param name="claims"></param>
        /// <returns></returns>
        private Dictionary<Guid, long> GetMaxNumberLine(IEnumerable<CreditorRegistryDS.CreditorClaimRow> claims)
        {
            var results = new Dictionary<Guid, long>();
            // One GetMaxLineNumber query runs per distinct building, before any history row is
            // built.
            foreach (var buildingId in claims.Select(claim => claim.building_id).Distinct())
            {
                results.Add(buildingId, _creditorClaimHistoryDAO.GetMaxLineNumber(buildingId));
            }
            return results;
        }
    }
}
