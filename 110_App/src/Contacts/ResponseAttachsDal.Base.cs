/*
 * Stores and lists response attachment rows linked to a request packet, over one connection fixed
 * at construction. LoadLinkIds returns only the first column of each matching row, as a list of
 * Guids. InsertLink writes one attachment row under a newly generated id and returns that id. Both
 * bind parameters through the DBCommandsHelper static helper and rethrow any failure as
 * ApplicationException with the original inside.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

using App.Resources;

namespace Contacts
{
    /// <summary>
    /// Обработка данных DAL для ResponseAttachs.Base
    /// </summary>
    /// <remarks>
    /// Обработка данных для ResponseAttachs.Base, включая загрузку и сохранение данных. 
    /// </remarks>
    internal class ProcessLinkStore
    {

        /// <summary>
        /// Kept for the store's lifetime; neither method opens, closes or disposes it.
        /// </summary>
        private IDbConnection connection;


        public ProcessLinkStore(IDbConnection conn)
        { connection = conn; }




        /// <summary>
        /// Выборка данных
        /// </summary>
        /// <param name="idRequestPacket">ID Запроса на вымогание ответов</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public List<Guid> LoadLinkIds(Guid idRequestPacket, IDbTransaction tran = null)
        {
            // An empty result set returns this list empty, never null.
            List<Guid> idsResposeAttach = new List<Guid>();

            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.ResponseAttachSelectSql());
            sqlString.Append(StringTable.ResponseAttachFromSql());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    // A null tran leaves the command without a transaction.
                    cmd.Transaction = tran;
                    
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamAttachRequestPacketId(), DbType.Guid, idRequestPacket);
                    using (IDataReader dataR = cmd.ExecuteReader())
                    {
                        // Only ordinal 0 is read, without a null check, so the select's first
                        // column must be a non-null Guid. Any other columns are ignored.
                        while (dataR.Read())
                            idsResposeAttach.Add(dataR.GetGuid(0));
                    }
                }
                return idsResposeAttach;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.ResponseAttachSelectError(), ex);
            }
        }




        /// <summary>
        /// Сохранение данных
        /// </summary>
        /// <param name="idResponse">ID вложения из запроса ContentRequestToElectronicResponse</param>
        /// <param name="idManproc">ID Дела о банкротстве</param>
        /// <param name="idDocument">ID того же документа, но уже в хранилище. Может быть null!</param>
        /// <param name="tran">Иннициализированная транзакция</param>
        /// <returns></returns>
        public Guid InsertLink(Guid idResponse, Guid idManproc, Guid? idDocument, IDbTransaction tran = null)
        {
            // The attachment id is generated on the client and returned only after the insert runs
            // without throwing.
            Guid idResponseAttach = System.Guid.NewGuid();

            StringBuilder sqlString = new StringBuilder();
            sqlString.Append(StringTable.ResponseAttachInsertSql());
            // Two column fragments, VALUES and four value fragments make up the statement; the
            // value side must reference the four parameters bound below.
            sqlString.Append(StringTable.ResponseAttachColumnsSql1());
            sqlString.Append(StringTable.ResponseAttachColumnsSql2());
            sqlString.Append(StringTable.SqlValuesClause());
            sqlString.Append(StringTable.ResponseAttachValuesSql1());
            sqlString.Append(StringTable.ResponseAttachValuesSql2());
            sqlString.Append(StringTable.ResponseAttachValuesSql3());
            sqlString.Append(StringTable.ResponseAttachValuesSql4());

            try
            {
                using (IDbCommand cmd = connection.CreateCommand())
                {
                    cmd.CommandText = sqlString.ToString();
                    cmd.Transaction = tran;
                    
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamResponseAttachId(), DbType.Guid, idResponseAttach);
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamManprocId(), DbType.Guid, idManproc);
                    // idDocument may be null and goes through DbValue; the other three ids are
                    // bound as plain Guids.
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamDocumentId(), DbType.Guid, GARTARO.DBHelpers.DBCommandsHelper.DbValue(idDocument));
                    GARTARO.DBHelpers.DBCommandsHelper.AddParameterWithValue(cmd, StringTable.ParamResponseId(), DbType.Guid, idResponse);
                    cmd.ExecuteNonQuery();
                }

                // Returned from inside the try, after the command has been disposed.
                return idResponseAttach;

            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.ResponseAttachInsertError(), ex);
            }
        }
    }
}
