using System;
using System.Data;
using System.IO;
using log4net;
using OBVEVO.Data;

namespace OBVEVO.DBUpdate.CourtDocumentsUpdate
{
    /// <summary>
    /// Update step to 3.290 of the court acts (CourtDocuments): the flag that an act's file lies
    /// in the file storage (in_file_storage), new in 3.290, is set from its path. Since 3.230 the
    /// path of a file in the storage is relative to its root (CourtDocumentsUpdateTo3230), so a
    /// relative path is in the storage and a full one outside it; an act without a path is not
    /// in the storage.
    /// </summary>
    public class CourtDocumentsUpdateTo32900
    {
        private readonly ILog log = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo32900));

        public void UpdateTo32900(IDbConnection connection, IDbTransaction updateTrans)
        {
            log.InfoFormat("Начало обновления таблицы CourtDocuments версии {0}", "3.280 -- 3.290");
            try
            {
                DataTable documents = StepCommands.Select(connection, updateTrans,
                    "SELECT id, file_path FROM CourtDocuments WHERE in_file_storage IS NULL");
                foreach (DataRow document in documents.Rows)
                {
                    string path = document.IsNull("file_path") ? string.Empty : document["file_path"].ToString();
                    bool inStorage = path.Length > 0 && !Path.IsPathRooted(path) && !path.Contains(":");
                    StepCommands.Execute(connection, updateTrans, "UPDATE CourtDocuments SET in_file_storage = @in_file_storage WHERE id = @id",
                        "@in_file_storage", inStorage, "@id", document["id"]);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении признака хранения судебных актов", ex);
            }
            log.InfoFormat("Закончили обновление таблицы CourtDocuments версии {0}", "3.280 -- 3.290");
        }
    }
}
