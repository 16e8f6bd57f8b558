/*
 * Stores financial-analysis results as JSON in the finanaliz_results column of the
 * ManagerProcedure row with the given manproc_id. Reading uses Результаты.FromJSON and writing
 * uses ToJSON, so the two must agree on the format. The caller supplies the connection.
 */
namespace GARTARO.Data.CS.FA.BO
{
    using System;
    using System.Data;
    using OBVEVO.Domain.FA;

    public class Storage
    {
        public static Результаты ReadForManProcId(IDbConnection con, Guid _ManProcID)
        {
            using(var cmd = con.CreateCommand())
            {
                cmd.CommandText = @"select finanaliz_results from ManagerProcedure where manproc_id=@proc_id";

                var p_proc_id = cmd.CreateParameter();
                p_proc_id.ParameterName = "@proc_id";
                p_proc_id.Value = _ManProcID;
                cmd.Parameters.Add(p_proc_id);

                using(var sqlr = cmd.ExecuteReader())
                {
                    // Only the first row is read. A missing row or a NULL column falls through to
                    // a new, empty Результаты, so the caller never gets null.
                    if(sqlr.Read() && !sqlr.IsDBNull(0))
                    {
                        return Результаты.FromJSON(sqlr[0].ToString());
                    }
                }
            }

            return new Результаты();
        }

        public static void StoreForManProcId(IDbConnection con, Guid _ManProcID, Результаты fa_results)
        {
            using (var cmd = con.CreateCommand())
            {
                cmd.CommandText = @"update ManagerProcedure set finanaliz_results=@fa_res where manproc_id=@proc_id";

                var fares = cmd.CreateParameter();
                fares.ParameterName = "@fa_res";
                fares.Value = fa_results.ToJSON();
                cmd.Parameters.Add(fares);


                var p_proc_id = cmd.CreateParameter();
                p_proc_id.ParameterName = "@proc_id";
                p_proc_id.Value = _ManProcID;
                cmd.Parameters.Add(p_proc_id);

                // The affected-row count is not checked: if no row has this manproc_id, nothing is
                // stored and no error is raised.
                cmd.ExecuteNonQuery();
            }
        }
    }
}
