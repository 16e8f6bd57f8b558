/*
 * Both queries run on the connection passed at construction. Each fills a CreditorRegistryDS
 * through a data adapter, and the result lands in its CreditorClaim table. GetOpenCreditorClaims
 * returns the root claims of a procedure that still await repayment. GetRepaidClaimGroupIds
 * returns the group ids of root claims that already have history rows, so a caller can use it to
 * drop grouped claims from the first result. Any failure is rethrown as DAOException with the
 * original exception as the inner one.
 */
using System;
using GARTARO.Data.CS;
using OBVEVO.Data;
using System.Data;
using System.Text;
using System.Linq;

namespace App.DataExchange
{
    /// <summary>
    /// Reads creditor claims for mass repayment; results come back as typed CreditorRegistryDS tables.
    /// </summary>
    class CreditorClaimAccess
    {
        readonly IDbConnection _conn;

        public CreditorClaimAccess(IDbConnection conn)
        {
            _conn = conn;
        }

        public CreditorRegistryDS GetOpenCreditorClaims(Guid manprocId)
        {
            var sbSql = new StringBuilder();
            // building_id is taken from Building next to CC.*, so each claim row carries the
            // building it belongs to through its registry.
            sbSql.Append("SELECT CC.*, B.building_id as building_id FROM ");
            sbSql.Append("(((SELECT * FROM Building WHERE manproc_id = @manproc_id) as B INNER JOIN CreditorRegistry as CR ON B.building_id = CR.building_id) ");
            sbSql.Append("INNER JOIN CreditorClaim as CC ON CR.registry_id = CC.registry_id) ");
            sbSql.Append("LEFT JOIN CreditorClaimHistory As CCH ON CC.claim_id = CCH.claim_id  ");
            // A claim counts as open only if all of these hold: it is a root claim (claim_id
            // equals root_id), it has a building_sum, the LEFT JOIN finds no CreditorClaimHistory
            // row for it, it has no exclude_date, include is true and is_archive is false.
            sbSql.Append("WHERE CC.building_sum IS NOT NULL AND CCH.claim_id IS NULL AND CC.claim_id = CC.root_id AND CC.exclude_date IS NULL AND CC.include AND NOT CC.is_archive");

            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();
                    Common.AddParameter(command, "@manproc_id", manprocId);

                    var adapter = Common.CreateDataAdapter(_conn);

                    // Mapping the default result name "Table" makes Fill load the rows into the
                    // dataset's typed CreditorClaim table rather than into a new table.
                    adapter.TableMappings.Add("Table", "CreditorClaim");

                    var dataset = new CreditorRegistryDS();

                    adapter.SelectCommand = command;

                    adapter.Fill(dataset);

                    return dataset;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении непогашенных требований объектов строительства по идентификатору процедуры", ex);
            }
        }

        public Guid[] GetRepaidClaimGroupIds(Guid manprocId)
        {
            var sbSql = new StringBuilder();
            sbSql.Append("SELECT CC.* FROM ");
            sbSql.Append("((SELECT * FROM CreditorRegistry WHERE manproc_id = @manproc_id) as CR ");
            sbSql.Append("INNER JOIN ");
            // Only root claims that have a group id are considered, and the INNER JOIN with
            // history keeps those with at least one history row, giving one result row per history
            // row.
            sbSql.Append("(SELECT claim_id, registry_id, claim_group_id FROM CreditorClaim WHERE claim_group_id IS NOT NULL AND claim_id = root_id) as CC ON CR.registry_id = CC.registry_id) ");
            sbSql.Append("INNER JOIN ");
            sbSql.Append("CreditorClaimHistory as CCH ON CC.claim_id = CCH.claim_id");
            try
            {
                using (var command = _conn.CreateCommand())
                {
                    command.CommandText = sbSql.ToString();
                    Common.AddParameter(command, "@manproc_id", manprocId);

                    var adapter = Common.CreateDataAdapter(_conn);

                    adapter.TableMappings.Add("Table", "CreditorClaim");

                    var dataset = new CreditorRegistryDS();

                    adapter.SelectCommand = command;

                    adapter.Fill(dataset);

                    // Only claim_group_id is read, and the same group id can appear several times,
                    // once for each matching claim and history row.
                    return dataset.CreditorClaim.Select(claim => claim.claim_group_id).ToArray();
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении идентификаторов групп требований имеющих погашения по идентификатору процедуры", ex);
            }
        }
    }
}
