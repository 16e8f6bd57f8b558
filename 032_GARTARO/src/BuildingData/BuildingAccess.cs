/*
 * Loads the buildings of a procedure into the typed Building table of a BuildingDS, each query
 * limited to buildings joined to creditor registries. Both methods use the connection passed at
 * construction and wrap any failure in DAOException.
 */
using System;
using System.Text;
using GARTARO.Data.CS;
using OBVEVO.Data;
using System.Data;

namespace BuildingData
{
    class BuildingAccess
    {
        readonly IDbConnection _conn;

        public BuildingAccess(IDbConnection conn)
        {
            _conn = conn;
        }

        public BuildingDS GetBuildingsByManprocId(Guid manprocId)
        {
            var sbSql = new StringBuilder();
            // DISTINCT is needed because the join to CreditorRegistry yields one row per registry,
            // so a building with several registries would otherwise repeat.
            sbSql.Append(@"SELECT DISTINCT B.* ");
            sbSql.Append(@"FROM Building B INNER JOIN CreditorRegistry CR ON B.building_id=CR.building_id ");
            sbSql.Append(@"WHERE B.manproc_id=@manproc_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();
                    Common.AddParameter(command, "@manproc_id", manprocId);

                    var adapter = Common.CreateDataAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Building");

                    var dataset = new BuildingDS();

                    adapter.SelectCommand = command;

                    adapter.Fill(dataset);

                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка объектов строительства имеющих требования по идентификатору процедуры", ex);
            }
        }

        /// <summary>
        /// Получить объекты по идентификатору процедуры
        /// </summary>
        /// <param name="manprocId"></param>
        /// <returns></returns>
        public BuildingDS GetBuildingsWithOpenClaims(Guid manprocId)
        {
            // Returns the buildings that have at least one root claim without a history row.
            // Unlike GetOpenCreditorClaims, it does not test building_sum, exclude_date, include
            // or is_archive, so it can list a building whose claims are not in that query's
            // result.
            var sbSql = new StringBuilder();
            sbSql.Append("SELECT DISTINCT B.* FROM ");
            sbSql.Append("(((SELECT * FROM Building WHERE manproc_id = @manproc_id) as B INNER JOIN CreditorRegistry as CR ON B.building_id = CR.building_id) ");
            sbSql.Append("INNER JOIN CreditorClaim as CC ON CR.registry_id = CC.registry_id) ");
            sbSql.Append("LEFT JOIN CreditorClaimHistory As CCH ON CC.claim_id = CCH.claim_id  ");
            // The LEFT JOIN together with the IS NULL test keeps only the claims for which no
            // CreditorClaimHistory row exists.
            sbSql.Append("WHERE CCH.claim_id IS NULL AND CC.claim_id = CC.root_id");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();
                    Common.AddParameter(command, "@manproc_id", manprocId);

                    var adapter = Common.CreateDataAdapter(_conn);

                    adapter.TableMappings.Add("Table", "Building");

                    var dataset = new BuildingDS();

                    adapter.SelectCommand = command;

                    adapter.Fill(dataset);

                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении списка объектов строительства по идентификатору процедуры", ex);
            }
        }
    }
}
