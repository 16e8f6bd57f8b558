/*
 * Writes and reads EFRSB message rows in dbo.tbl_efrsb_message over one IDbConnection handed in by
 * the caller, which no method here opens or closes. SaveAll runs a batch of InsertRecord calls
 * inside one ReadCommitted transaction, so the batch is committed or rolled back as a whole.
 * InsertRecord can also run on its own with a null transaction. FindRecordKey returns the highest
 * revision stored for a debtor among non-phantom rows. LoadByIds fills a typed dataset with
 * messages joined to their debtor's short name, and every database error is rethrown as
 * DataMappingException with the original as inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using App.DocumentScanning;
using OBVEVO.Domain.Efrsb;

namespace Persistence
{

    /// <summary>
    ///     Хелпер для работы с БД
    /// </summary>
    internal class FedresursMessageStore
    {
        /// <summary>
        ///     Коннет к БД
        /// </summary>
        private readonly IDbConnection _dbConnection;

        public FedresursMessageStore(IDbConnection dbConnection)
        {
            // Every command and transaction in this class is created from this one connection.
            _dbConnection = dbConnection;
        }

        /// <summary>
        ///     Добавляем запись фантома
        /// </summary>
        /// <param name="ListMessages"> Список сообщений</param>
        public void SaveAll(IList<FedresursMessageRecord> ListMessages)
        {
            // The transaction is begun before the loop so that each insert below is enlisted in
            // it; an empty list commits an empty transaction.
            var trns = _dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                foreach (var message in ListMessages)
                {
                    // If any insert throws, the rows already inserted in this batch are rolled
                    // back by the catch below.
                    InsertRecord(message, trns);
                }
                trns.Commit();
            }
            catch (Exception ex)
            {
                if (trns != null)
                    trns.Rollback();
                // An InsertRecord failure arrives here already wrapped in DataMappingException and
                // is wrapped once more, with the message specific to batch inserts.
                throw new DataMappingException(DBMessages.EfrsbMessageBaseInsertError, ex);
            }
        }

        /// <summary>
        ///     Добавляем запись фантома
        /// </summary>
        /// <param name="message"> Сообщение</param>
        /// <param name="transaction">Транзакция</param>
        public void InsertRecord(FedresursMessageRecord message, IDbTransaction transaction)
        {
            var sqlText = new StringBuilder();
            sqlText.Append(
                "insert into dbo.tbl_efrsb_message(cdbid_debtor, crevnumber,cmessagebody, dmessagedate,cmessagetype,cmessagenumber,bisfantom, bisadditional,nmessagearbitraltype,cguidp) ");
            // The parameter names listed here must match the AddTypedParameter calls below one for
            // one, or the provider rejects the command.
            sqlText.Append(" values (@debtor, @revision,@body,@publishdate,@nametype,@number,@isfantom, @isadditional, @messageArbitraryDecreeType,@cguidp);");
            try
            {
                using (var cmd = _dbConnection.CreateCommand())
                {
                    cmd.CommandText = sqlText.ToString();
                    // With a null transaction the command runs without an explicit transaction,
                    // which is how a single record can be stored outside SaveAll.
                    if (transaction != null)
                        cmd.Transaction = transaction;

                    DatabaseHelpers.AddTypedParameter(cmd, "@debtor", DbType.Guid, message.DebtorId);
                    DatabaseHelpers.AddTypedParameter(cmd, "@revision", DbType.Int32, message.Revision);
                    DatabaseHelpers.AddTypedParameter(cmd, "@body", DbType.String, message.Body);
                    DatabaseHelpers.AddTypedParameter(cmd, "@publishdate", DbType.DateTime, message.PublishDate);
                    DatabaseHelpers.AddTypedParameter(cmd, "@nametype", DbType.String, message.MessageType);
                    DatabaseHelpers.AddTypedParameter(cmd, "@number", DbType.String, message.MessageNumber);
                    // Rows written here always carry bisfantom and bisadditional as false, so
                    // FindRecordKey, which filters on bisfantom=false, counts every record
                    // inserted by this method.
                    DatabaseHelpers.AddTypedParameter(cmd, "@isfantom", DbType.Boolean, false);
                    DatabaseHelpers.AddTypedParameter(cmd, "@isadditional", DbType.Boolean, false);
                    DatabaseHelpers.AddTypedParameter(cmd, "@messageArbitraryDecreeType", DbType.Int16, message.MessageArbitralDecreeType);
                    Guid tempGuid;
                    // MessageGuid is a string; a null or unparseable value stores NULL in cguidp
                    // instead of failing the insert.
                    if (Guid.TryParse(message.MessageGuid, out tempGuid))
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "@cguidp", DbType.Guid, tempGuid);
                    }
                    else
                    {
                        DatabaseHelpers.AddTypedParameter(cmd, "@cguidp", DbType.Guid, DBNull.Value);
                    }
                    
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new DataMappingException(DBMessages.MessageGetError, e);
            }
        }

        /// <summary>
        /// Метод получения последней ревизии по должнику 
        /// </summary>
        /// <param name="cdbid"> Гуид должника </param>
        /// <returns>Последняя ревизия </returns>
        public string FindRecordKey(Guid cdbid)
        {
            // MAX over no matching rows yields NULL, which becomes a null return below.
            var sqlText = "select Max(crevnumber) from dbo.tbl_efrsb_message where cdbid_debtor = @cdbid and bisfantom=false";
            try
            {
                using (var cmd = _dbConnection.CreateCommand())
                {
                    cmd.CommandText = sqlText;
                    DatabaseHelpers.AddTypedParameter(cmd, "@cdbid", DbType.Guid, cdbid);
                    var result = cmd.ExecuteScalar();

                    // The revision comes back as text, e.g. a stored revision 7 returns "7".
                    return DatabaseHelpers.IsNull(result) ? null : result.ToString();
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(DBMessages.LastRevisionGetError, ex);
            }
        }

        /// <summary>
        ///     Получем из ЕФРСБ сообщения, найденные по идентификаторам в фантомной базе
        /// </summary>
		/// <param name="cguids"> Идентификаторы</param>
        public EfrsbMessagesDBSchema LoadByIds(IEnumerable<Guid> cguids)
        {
            // An empty sequence returns an empty dataset without a query, which also avoids
            // building "in ()". The sequence is enumerated again below by First and Skip.
            if (!cguids.Any()) return new EfrsbMessagesDBSchema();

            var sqlText = new StringBuilder();
            sqlText.Append("Select ");
            sqlText.Append(
                "m.cbdid_message,m.cdbid_debtor,m.crevnumber,m.cmessagebody,m.dmessagedate,m.cmessagetype,m.cmessagenumber,m.bisadditional, m.nmessagearbitraltype, d.cshortname,m.cguidp ");
            sqlText.Append(" from dbo.tbl_efrsb_message m join tbl_debtor d on m.cdbid_debtor=d.cdbid");
            sqlText.Append(" where m.cbdid_message in (");
            try
            {
                using (var cmd = _dbConnection.CreateCommand())
                {
                    var index = 0;
                    const string paramNamePattern = "@p{0}";
                    // Each id gets its own numbered Guid parameter; three ids build "in
                    // (@p0,@p1,@p2)".
                    var paramName = string.Format(paramNamePattern, index++);
                    sqlText.Append(paramName);
                    DatabaseHelpers.AddTypedParameter(cmd, paramName, DbType.Guid, cguids.First());

                    foreach (var cguid in cguids.Skip(1))
                    {
                        sqlText.Append(",");
                        paramName = string.Format(paramNamePattern, index++);
                        sqlText.Append(paramName);
                        DatabaseHelpers.AddTypedParameter(cmd, paramName, DbType.Guid, cguid);
                    }
                    sqlText.Append(")");
                    cmd.CommandText = sqlText.ToString();
                    IDbDataAdapter da;
                    {
                        var dts = new EfrsbMessagesDBSchema();
                        da = DatabaseHelpers.CreateAdapter(_dbConnection);
                        // Fill names its first result set "Table", so this mapping routes the rows
                        // into the dataset's FedresursMessageRecord table.
                        da.TableMappings.Add("Table",
                                             dts.FedresursMessageRecord.TableName);
                        da.SelectCommand = cmd;
                        da.Fill(dts);
                        return dts;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(DBMessages.PhantomMessagesGetError, ex);
            }
        }
    }
}
