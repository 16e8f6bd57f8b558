/*
 * Reads bankruptcy-procedure details and ЕФРСБ message records from the database through one
 * IDbConnection, and reports the highest message revision stored for a debtor. Each method builds
 * a parameterized command, maps the result rows to objects, and turns any failure inside its try
 * block into a DAOException with a Russian message. The DebtorId in the object that LoadProcedure
 * returns is the key that LoadMessages and GetLastRevision take. The methods here neither open nor
 * close the connection, so it must already be usable when they run.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using App.Procedures;
using GARTARO.Data.CS;
using OBVEVO.Domain.Efrsb;

namespace AccountActions
{
    // DAO для обработки запросов по данным о должнике
    internal class EfrsbRepository
    {
        /// <summary>
        /// Supplied by the caller and kept for the repository's lifetime; commands are created on
        /// it per call.
        /// </summary>
        private IDbConnection connection;

        public EfrsbRepository(IDbConnection conn)
        {
            connection = conn;
        }

        // Получить данные о процедуре
        public ProcedureDetails LoadProcedure(Guid manprocId)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append("SELECT MP.deptor_id, MP.manager_id, MP.verdict_id, MP.judge_name, ");
            stringBuilder.Append("D.inn, D.ogrn, D.snils FROM ManagerProcedure MP ");
            stringBuilder.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id ");
            // The inner join drops any procedure whose deptor_id has no Deptor row, so such an id
            // yields no row and LoadProcedure returns null.
            stringBuilder.Append("WHERE MP.manproc_id = @manproc_id");
            try
            {
                using (IDbCommand dbCommand = connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    Common.AddTypedParameter(dbCommand, "@manproc_id", DbType.Guid, manprocId);
                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        if (dataReader.Read())
                        {
                            // Only the first row is used, and columns are read by position in
                            // SELECT order. Columns 0 and 1 are read as Guids with no null check,
                            // while a NULL in columns 2–6 becomes a null string.
                            return new ProcedureDetails
                            {
                                ManprocId = manprocId,
                                DebtorId = dataReader.GetGuid(0),
                                ManagerId = dataReader.GetGuid(1),
                                CaseNumber = (dataReader.IsDBNull(2) ? null : dataReader.GetString(2)),
                                JudgeName = (dataReader.IsDBNull(3) ? null : dataReader.GetString(3)),
                                DebtorInn = (dataReader.IsDBNull(4) ? null : dataReader.GetString(4)),
                                DebtorOgrn = (dataReader.IsDBNull(5) ? null : dataReader.GetString(5)),
                                DebtorSnils = (dataReader.IsDBNull(6) ? null : dataReader.GetString(6))
                            };
                        }
                        // An unknown manproc_id gives null rather than an exception, so callers
                        // must check the result.
                        return null;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при загрузке информации о процедуре для формы со списком сообщений ЕФРСБ", ex);
            }
        }

        // Получить список сообщений ЕФРСБ для заданного должника
        public List<FedresursMessageRecord> LoadMessages(Guid debtorId)
        {
            List<FedresursMessageRecord> list = new List<FedresursMessageRecord>();
            // The reader below reads these by position, so index 3 is publish_date and index 6 is
            // body; reordering this array changes what each property receives.
            string[] array = new string[7] { "message_id", "debtor_id", "revision", "publish_date", "message_type", "message_number", "body" };
            // The command is built before the try, so an error while building it escapes without
            // being wrapped in DAOException.
            IDbCommand dbCommand = Common.CreateSelectByGuidCommandWithColumns(connection, "ElrolorMessages", array, "debtor_id", debtorId);
            try
            {
                using (dbCommand)
                {
                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            FedresursMessageRecord item = new FedresursMessageRecord
                            {
                                MessageId = dataReader.GetInt32(0),
                                DebtorId = dataReader.GetGuid(1),
                                Revision = dataReader.GetInt32(2),
                                MessageType = dataReader.GetString(4),
                                MessageNumber = dataReader.GetString(5),
                                Body = dataReader.GetString(6)
                            };
                            // publish_date is the only column checked for NULL here; when it is
                            // NULL, PublishDate keeps its default value.
                            if (!dataReader.IsDBNull(3))
                            {
                                item.PublishDate = dataReader.GetDateTime(3);
                            }
                            list.Add(item);
                        }
                        // A debtor with no messages gets an empty list, not null.
                        return list;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при загрузке списка сообщений ЕФРСБ", ex);
            }
        }

        // Получить номер последней ревизии информации о сообщениях ЕФРСБ
        public int GetLastRevision(Guid debtorId)
        {
            StringBuilder stringBuilder = new StringBuilder();
            if (Common.IsNpgsqlConnection(connection))
            {
                stringBuilder.Append("SELECT MAX(revision)::int ");
            }
            else
            {
                stringBuilder.Append("SELECT MAX(revision) ");
            }
            stringBuilder.Append("FROM ElrolorMessages WHERE debtor_id = @debtor_id");
            try
            {
                using (IDbCommand dbCommand = connection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    Common.AddTypedParameter(dbCommand, "@debtor_id", DbType.Guid, debtorId);
                    object obj = dbCommand.ExecuteScalar();
                    // MAX over zero rows is NULL, so a debtor with no messages gets 0; with
                    // revisions 1, 2 and 5 stored, the result is 5.
                    if (!Common.IsDBNull(obj))
                    {
                        return (int)obj;
                    }
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DAOException("Произошла ошибка при получении номера последней ревизии сообщений ЕФРСБ", ex);
            }
        }
    }
}
