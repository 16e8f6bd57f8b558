using System;
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.DBUpdate.DebtorUpdate;

namespace OBVEVO.DBUpdate.CourtDocumentsUpdate
{
    /// <summary>
    /// Update step to 4.400 of the court acts' names (CourtDocuments.name): line breaks become
    /// single spaces, as the debtors' names in the same release (DebtorNameNewLineTo4400).
    /// </summary>
    public static class CourtDocumentsUpdateTo4400
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo4400));

        public static void UpdateCourtDocumentsTo4400(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 4 && version.Minor == 400 && version.Build < 0))
                return;
            log.InfoFormat("Начало обновления таблицы CourtDocuments версии {0}", "4.300.1 -- 4.400");
            try
            {
                DataTable documents = StepCommands.Select(connection, transaction,
                    "SELECT id, name FROM CourtDocuments WHERE name LIKE @cr OR name LIKE @lf", "@cr", "%\r%", "@lf", "%\n%");
                foreach (DataRow document in documents.Rows)
                    StepCommands.Execute(connection, transaction, "UPDATE CourtDocuments SET name = @name WHERE id = @id",
                        "@name", DebtorNameNewLineTo4400.OneLine(document["name"]), "@id", document["id"]);
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении наименований судебных актов", ex);
            }
        }
    }
}
