/*
 * For every ManagerProcedure row, looks up an assembly by the stored creditors' assembly date and
 * by the builders' meeting date. When a match is found, it records the first match's id as the
 * current assembly of that type for the row's manager, procedure and debtor. Update loads all rows
 * through ManagerProcedureBO and passes each one to CriptPasswords, which makes the lookups and
 * the write through the business-object layer.
 */
#region Using directives

using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.DBUpdate;

#endregion

namespace OBVEVO.DBUpdate.ManagerProcedureUpdate
{
    public class ManagerProcedureUpdate
    {
        #region Vars

        private readonly ILog log = LogManager.GetLogger(typeof(ManagerProcedureUpdate));

        #endregion

        #region Functions

        public void Update(IDbConnection connection)
        {
            log.InfoFormat("Добавляем id текущего собрания кредиторов по дате в ManagerProcedureDS  {0}--{1}", "3.97.2", "3.98.0");

            ManagerProcedureDS ds = ManagerProcedureBO.GetAll((IDbConnection)null);
            foreach (ManagerProcedureDS.ManagerProcedureRow ManagerProcedure in ds.ManagerProcedure)
            {
                CriptPasswords(ManagerProcedure);
            }
        }

        /// <summary>
        /// добавленяет id текущего собрания 
        /// </summary>
        static void CriptPasswords(ManagerProcedureDS.ManagerProcedureRow row)
        {
            AssemblyDS ds = new AssemblyDS();

            //Получаем собрание по дате из manprocdedure 
            if(!row.Isassembly_dateNull())
            {
                ds = AssemblyBO.GetByDate(row.manproc_id, row.assembly_date, AssemblyType.Creditors);
            }

            //Получаем заседание по дате из manprocedure
            if (!row.Isassembly_builder_dateNull())
            {
                // When both dates are set, this result replaces the creditors' lookup, so only the
                // builders' assembly can be recorded for such a row.
                ds = AssemblyBO.GetByDate(row.manproc_id, row.assembly_builder_date, AssemblyType.Builders);
            }

            // If neither date is set, ds stays empty and nothing is written. Otherwise only the
            // first returned assembly is used, and its own stored type decides which
            // current-assembly slot is set.
            if(ds.Assembly.Count > 0)
            {
                // Если есть, то обновляем в ManagerProcedureDS
                ManagerProcedureBO.SetCurrentAssemblyIdByType(row.manager_id, row.procedure_id, row.deptor_id, ds.Assembly[0].assembly_id, (AssemblyType)ds.Assembly[0].type);
            } 
                
            
        }
        #endregion
    }
}
