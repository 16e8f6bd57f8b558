using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using System.Data.OleDb;

namespace OBVEVO.DBUpdate.CourtDocumentsUpdate
{
    /// <summary>
    /// Upgrade step 3.100.1 -&gt; 3.100.2 that ties CourtDocuments.manproc_id to ManagerProcedure
    /// with a cascading foreign key.
    /// </summary>
    public class CourtDocumentsUpdate
    {
        /// <summary>
        /// Логгер
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof(CourtDocumentsUpdate));

        public void Update(IDbConnection connection)
        {
            AddForeignKey(connection);
        }

        private void AddForeignKey(IDbConnection d)
        {
            log.InfoFormat("Start update CourtDocuments version 3.100.1 -- 3.100.2");

            //получим записи из менеджера процедур, если существует запись ссылающаяся в таблице CourtDocuments
            //на запись в таблице ManagerProcedure, которой больше нет, то необходимо ее удалить во избежание ошибок
            //при создании ограничения ключа
            ManagerProcedureDS procman = ManagerProcedureBO.GetAll(null);
            CourtDocumentsDS courtdocs = CourtDocumentsBO.GetAll();
            // Only membership is tested, so duplicate procedure ids collapse harmlessly.
            HashSet<Guid> procguids = new HashSet<Guid>();

            foreach (ManagerProcedureDS.ManagerProcedureRow row in procman.ManagerProcedure)
            {
                if (!procguids.Contains(row.manproc_id))
                {
                    procguids.Add(row.manproc_id);
                }
            }

            // Orphans must go before the ALTER below, since adding the key fails while any row
            // points at a missing procedure.
            foreach (CourtDocumentsDS.CourtDocumentsRow row in courtdocs.CourtDocuments)
            {
                //если ключа в списке процедур нет, то необходимо удалить судебный акт
                if (!procguids.Contains(row.manproc_id))
                {
                    log.InfoFormat("Удаление судебного акта под id={0}", row.id);
                    CourtDocumentsBO.DeleteById(row.id);
                }
            }


            // The command is not given a transaction, so it runs outside any caller transaction
            // and after the orphan deletes have already been issued.
            IDbCommand cmd = d.CreateCommand();
            try
            {
                cmd.CommandText = "ALTER TABLE CourtDocuments ADD CONSTRAINT CourtDocuments_FK_ManagerProcedure FOREIGN KEY (manproc_id) REFERENCES ManagerProcedure(manproc_id) ON UPDATE CASCADE ON DELETE CASCADE";                
                // Only a PostgreSQL connection gets DEFERRABLE INITIALLY IMMEDIATE; the plain
                // statement is sent to every other connection type.
                if (DB.GetConnectionType(DB.g_Connection) == DB.DBConnectionType.PostgreSQL)
                {
                    cmd.CommandText = cmd.CommandText + " DEFERRABLE INITIALLY IMMEDIATE";
                }
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                // Any failure, including the key already existing, surfaces as BOException with
                // the original as inner exception.
                throw new BOException("Произошла ошибка при добавлении ключа-связки судебных актов и процедур", ex);
            }

            log.InfoFormat("End update CourtDocuments version 3.100.1 -- 3.100.2");
        }
    }
}
