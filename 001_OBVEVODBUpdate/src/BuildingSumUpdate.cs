/*
 * Recomputes building_sum and building_rest for every construction object from its creditor claims
 * and saves the changed rows. Update only picks a log message from the database version and then
 * runs DoWork in every case. DoWork loads all buildings and, for each one, loads its claims up to
 * DateTime.MaxValue. It sums the stand-alone root claims plus one representative claim per claim
 * group, then writes all buildings back in a single BuildingBO.Update call.
 */
namespace OBVEVO.DBUpdate
{
    #region

    using System;
    using System.Linq;

    using log4net;

    using OBVEVO.Data;
    using OBVEVO.Data.BO;

    #endregion

    /// <summary>The building sum update.</summary>
    public class BuildingSumUpdate
    {
        /// <summary>
        /// The logger.
        /// </summary>
        private readonly ILog _logger = LogManager.GetLogger(typeof(BuildingSumUpdate));

        /// <summary>Обновление.</summary>
        /// <param name="versionDB">The _VERSION db.</param>
        public void Update(Version versionDB)
        {
            // System.Version reports Build as -1 when only two parts are given, so this branch
            // matches a plain 3.110.
            if (versionDB.Major == 3 && versionDB.Minor == 110 && versionDB.Build < 0)
            {
                this._logger.InfoFormat("Start update Building version 3.100.1 -- 3.110");
            }
            else if (versionDB.Major == 3 && versionDB.Minor == 110 && versionDB.Build == 2)
            {
                this._logger.InfoFormat("Start update Building version 3.110.1 -- 3.110.2");
            }

            // The version checks above only choose the log text; the recalculation runs for any
            // version passed in.
            this.DoWork();
        }

        private void DoWork()
        {
            // Получить все объекты строительства
            try
            {
                var building = BuildingBO.GetAll();
                foreach (BuildingDS.BuildingRow b in building.Building)
                {
                    // Получить все требования связанные зданием строительства
                    var creditorClaims = new CreditorRegistryDS();
                    CreditorClaimBO.GetByBuildingIncluded(b.building_id, DateTime.MaxValue, creditorClaims, null);
                    // Stand-alone claims have no group, are their own root (root_id equals
                    // claim_id), are not excluded and do not have status 1.
                    var solo =
                        creditorClaims.CreditorClaim.Where(
                            x => !x._have_group_id && !x.Isroot_idNull() && x.root_id == x.claim_id && x.Isexclude_dateNull() && x.status != 1)
                            .ToList();
                    // Grouped claims must also be included and not archived; a claim that is
                    // grouped but excluded adds nothing.
                    var inGroup =
                        creditorClaims.CreditorClaim.Where(
                            x => x._have_group_id && x.include && x.Isexclude_dateNull() && !x.Isroot_idNull() && x.root_id == x.claim_id && x.status != 1 && !x.is_archive)
                            .ToList();

                    var claimGroupIds = inGroup.Select(x => x.claim_group_id).Distinct().ToList();

                    decimal sum = solo.Sum(x => x.building_sum);
                    decimal rest = solo.Sum(x => x.building_rest);
                    // Each group is counted once, using its first claim. For example, a group of
                    // three claims each with building_sum 100 adds 100, not 300.
                    foreach (var claimGroupId in claimGroupIds)
                    {
                        var claim = inGroup.First(x => x.claim_group_id == claimGroupId);
                        sum += claim.building_sum;
                        rest += claim.building_rest;
                    }

                    b.building_sum = sum;
                    b.building_rest = rest;
                }

                // The dataset is saved only when there are rows and at least one value actually
                // changed.
                if (building.Building.Count > 0 && building.HasChanges())
                {
                    BuildingBO.Update(building);
                }
            }
            catch (Exception exception)
            {
                throw new Exception("Ошибка при обновлении сумм по объектам строительства", exception);
            }
        }
    }
}
