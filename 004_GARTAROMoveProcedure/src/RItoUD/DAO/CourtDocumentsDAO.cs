using System;
using System.Collections.Generic;
using System.Data;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    /// <summary>
    /// Court documents of a procedure (table CourtDocuments: the file's path and its kind).
    /// </summary>
    class CourtDocumentsDAO
    {
        private readonly IDbConnection _conn;

        public CourtDocumentsDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        public List<CourtDocumentPath> GetCourtDocumentPathList(Guid manprocId, IDbTransaction tr)
        {
            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = "SELECT id, file_path FROM CourtDocuments WHERE manproc_id = @manproc_id";
                cmd.Transaction = tr;
                cmd.AddParameterWithValue("@manproc_id", DbType.Guid, manprocId);
                return DBCommandsHelper.GetAllRowsToObjectList<CourtDocumentPath>(cmd);
            }
        }

        /// <summary>Copies the document's record to the new procedure with the given (rewritten) path.</summary>
        public void CopyCourtDocument(CourtDocumentPath document, Guid newManprocId, IDbTransaction tr)
        {
            try
            {
                using (var cmd = _conn.CreateCommand())
                {
                    cmd.CommandText = "INSERT INTO CourtDocuments (id, manproc_id, type, file_path) " +
                        "SELECT @new_id, @manproc_id, type, @file_path FROM CourtDocuments WHERE id = @id";
                    cmd.Transaction = tr;
                    cmd.AddParameterWithValue("@new_id", DbType.Guid, Guid.NewGuid());
                    cmd.AddParameterWithValue("@manproc_id", DbType.Guid, newManprocId);
                    cmd.AddParameterWithValue("@file_path", DbType.String, DBCommandsHelper.DbValue(document.FilePath));
                    cmd.AddParameterWithValue("@id", DbType.Guid, document.ID);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании судебного документа в другую процедуру.", ex);
            }
        }
    }
}
