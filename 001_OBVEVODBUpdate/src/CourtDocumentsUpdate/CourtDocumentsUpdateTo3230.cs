/*
 * Rewrites each non-null CourtDocuments.file_path by removing Settings.Instance.AFMRoot from it.
 * UpdateCourtDocumentsFilePath loads all rows through CourtDocumentsBO.GetAll. It then issues one
 * parameterised UPDATE per row with a path, inside the caller's transaction. The parameters are
 * built through AddParameter.
 */
using System;
using System.Data;
using log4net;
using OBVEVO.Data;
using OBVEVO.Common;

namespace OBVEVO.DBUpdate.CourtDocumentsUpdate
{
    /// <summary>
    /// Скрипт обновления таблицы CourtDocuments с версии 3.220.2 на 3.230
    /// </summary>
    public class CourtDocumentsUpdateTo3230
    {
        /// <summary>
        /// Логгер
        /// </summary>
        private readonly ILog log = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo3230));

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            UpdateCourtDocumentsFilePath(connection, updateTrans);
        }

        private void UpdateCourtDocumentsFilePath(IDbConnection d, IDbTransaction t)
        {
            log.InfoFormat("Начало обновления путей до судебных актов в таблице CourtDocuments версия 3.220.2 -- 3.230");

            CourtDocumentsDS courtDocsData = CourtDocumentsBO.GetAll();

            foreach (CourtDocumentsDS.CourtDocumentsRow doc in courtDocsData.CourtDocuments)
            {
                try
                {
                    string strPath = string.Empty;
                    // Null paths are skipped. A path that does not contain the root is still
                    // written back, unchanged.
                    if (!doc.Isfile_pathNull())
                    {
                        // Replace removes every occurrence, not only a leading one: with a root of
                        // D:\afm\ the path D:\afm\cases\1.pdf becomes cases\1.pdf.
                        strPath = doc.file_path.Replace(Settings.Instance.AFMRoot, "");

                        System.Text.StringBuilder strQuery = new System.Text.StringBuilder();
                        strQuery.Append("UPDATE CourtDocuments ");
                        strQuery.Append("SET file_path = @file_path WHERE id=@id");

                        IDbCommand cmd = d.CreateCommand();
                        cmd.CommandText = strQuery.ToString();
                        cmd.Transaction = t;
                        AddParameter(cmd, "@file_path", DbType.String, strPath);
                        AddParameter(cmd, "@id", DbType.Guid, doc.id);
                        cmd.ExecuteNonQuery();
                    }
                }
                catch (Exception ex)
                {
                    // A failure on any row stops the loop. Rows already updated stay in t, so the
                    // caller's commit or rollback decides whether they persist.
                    throw new BOException("Произошла ошибка при обновлении путей до судебных актов и процедур", ex);
                }
            }

            log.InfoFormat("Закончили обновление таблицы CourtDocuments версии 3.220.2 -- 3.230");
        }

        private void AddParameter(IDbCommand cmd, string parameterName, DbType dbType, object value)
        {
            // Parameters are created through the command's own CreateParameter, so the same code
            // works with whichever provider backs d.
            IDbDataParameter parm = cmd.CreateParameter();
            parm.ParameterName = parameterName;
            parm.DbType = dbType;
            parm.Value = value;
            cmd.Parameters.Add(parm);
        }
    }
}
