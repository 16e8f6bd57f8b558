/*
 * Static data access for rows that link groups to work items and structures, plus a per-work-item
 * detail load. Every method creates a fresh DataAccessor on DbConnectionManager.Connection, binds
 * Guid parameters whose names come from StringTable, and runs the command the accessor supplies.
 * Each failure is rethrown as a DataAccessException that wraps the original exception. The Insert
 * and Delete methods run in their own ReadCommitted transaction unless the caller passes one in,
 * so several writes can be committed or rolled back together.
 */
using System;
using System.Collections.Generic;
using App.Data4;
using App.Resources;
using App.Views2;
using DataSync;

namespace Accounting
{
    public class RecordRepository2
    {
        /// <summary>
        /// One shared log4net logger; most failure paths log through it before rethrowing.
        /// </summary>
        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(RecordRepository2));

        /// <summary>
        /// Формирование данных объекта на основании строки полученной из базы данных.
        /// </summary>
        /// <param name="reader">Строка полученная из базы данных.</param>
        /// <returns>Данные объекта.</returns>
        private static ReportItem CreateItem(System.Data.IDataReader reader)
        {
            // The ReportItem is filled by column name, not position, so column order in the result
            // set does not matter. Columns that are unknown or NULL leave the item's corresponding
            // value unset.
            ReportItem item = new ReportItem();

            for (int index = 0; index < reader.FieldCount; index++)
            {
                // NULL columns are skipped before any typed getter runs, so GetGuid, GetString and
                // the others only see non-null values.
                if (!reader.IsDBNull(index))
                {
                    string name = reader.GetName(index);

                    if (name == StringTable.ClX())
                    {
                        item.SetParentId(reader.GetGuid(index));
                    }
                    else if (name == StringTable.LocalText696())
                    {
                        item.SetEntityId(reader.GetGuid(index));
                    }
                    else if (name == StringTable.CSE())
                    {
                        // The position column is accepted as byte or short and widened to int, for
                        // example a byte 3 becomes 3. A value of any other type is ignored, and
                        // the position stays unset.
                        object value = reader.GetValue(index);
                        if (value is byte)
                        {
                            item.SetPosition((int)(byte)value);
                        }
                        else if (value is short)
                        {
                            item.SetPosition((int)(short)value);
                        }
                    }
                    else if (name == StringTable.CSe())
                    {
                        item.SetCode(reader.GetString(index));
                    }
                    else if (name == StringTable.CSF())
                    {
                        item.SetTitle(reader.GetString(index));
                    }
                    else if (name == StringTable.LocalText699())
                    {
                        item.SetAmount(reader.GetDecimal(index));
                    }
                    else if (name == StringTable.aFY())
                    {
                        item.SetIssuedOn(reader.GetDateTime(index));
                    }
                }
            }

            return item;
        }

        /// <summary>
        /// Получить ресурсы для группировки видов работ определенной файловой структуры.
        /// </summary>
        /// <param name="structureId">Id-файловой структуры.</param>
        /// <returns>Ресурсы для группировки.</returns>
        public static System.Collections.Generic.List<ReportItem> FindAll(System.Guid structureId)
        {
            // The accessor is created inside the try, so a failure to build it is also logged and
            // wrapped.
            try
            {
                List<ReportItem> items = new List<ReportItem>();

                DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
                using (System.Data.IDbCommand command = accessor.A())
                {
                    DbAdapterHelper.AddParameter(command, StringTable.aeK(), structureId, System.Data.DbType.Guid);

                    using (System.Data.IDataReader reader = command.ExecuteReader())
                    {
                        // Each row becomes one ReportItem; a query with no rows returns an empty
                        // list, not null.
                        while (reader.Read())
                        {
                            items.Add(CreateItem(reader));
                        }
                    }

                    // The reader is already disposed at this point, and the command is disposed as
                    // the using block exits after the return.
                    return items;
                }
            }
            catch (System.Exception ex)
            {
                // The same StringTable message is used for both the log entry and the wrapping
                // exception, with the original exception kept as the inner one.
                Log.Error(StringTable.CMF(), ex);
                throw new DataAccessException(StringTable.CMF(), ex);
            }
        }

        /// <summary>
        /// Получить дополнительную информацию о виде работ.
        /// </summary>
        /// <param name="workId">Вид работ.</param>
        /// <returns>Дополнительная информация о виде работ.</returns>
        public static b LoadDataSet(System.Guid workId)
        {
            // Unlike FindAll, the accessor is created outside the try, so an exception from its
            // constructor reaches the caller unwrapped and unlogged.
            DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
            try
            {
                b data = new b();

                // The query runs through the accessor's adapter. Fill loads the result into the
                // new object created above, and that object is returned.
                accessor.lhn.SelectCommand = accessor.a();
                DbAdapterHelper.AddParameter(accessor.lhn.SelectCommand, StringTable.aFO(), workId, System.Data.DbType.Guid);
                accessor.lhn.Fill(data);

                return data;
            }
            catch (System.Exception ex)
            {
                Log.Error(StringTable.aUb(), ex);
                throw new DataAccessException(StringTable.aUb(), ex);
            }
        }

        /// <summary>
        /// The scalar result may arrive as int or long depending on the provider; both are returned
        /// as long.
        /// </summary>
        public static long CountByOwner(System.Guid ownerId)
        {
            try
            {
                DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
                using (System.Data.IDbCommand command = accessor.B())
                {
                    DbAdapterHelper.AddParameter(command, StringTable.aFO(), ownerId, System.Data.DbType.Guid);

                    object result = command.ExecuteScalar();
                    if (result is int)
                    {
                        return (int)result;
                    }

                    if (result is long)
                    {
                        return (long)result;
                    }

                    // Any other result type is parsed from its text. Text that is not an int, such
                    // as "12.5" or a value beyond the int range, leaves count at 0, and 0 is
                    // returned.
                    int count;
                    int.TryParse(result.ToString(), out count);
                    return count;
                }
            }
            catch (System.Exception ex)
            {
                Log.Error(StringTable.agR(), ex);
                throw new DataAccessException(StringTable.agR(), ex);
            }
        }

        /// <summary>
        /// Returns the scalar as a decimal. When parsing fails, the result is 0: a DBNull result
        /// has empty text, so it comes back as 0.
        /// </summary>
        public static decimal SumByOwner(System.Guid ownerId)
        {
            try
            {
                DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
                using (System.Data.IDbCommand command = accessor.d())
                {
                    DbAdapterHelper.AddParameter(command, StringTable.aFO(), ownerId, System.Data.DbType.Guid);

                    decimal sum;
                    // TryParse uses the current culture, so the decimal separator in the scalar's
                    // text must match that culture to parse.
                    decimal.TryParse(command.ExecuteScalar().ToString(), out sum);
                    return sum;
                }
            }
            catch (System.Exception ex)
            {
                Log.Error(StringTable.agR(), ex);
                throw new DataAccessException(StringTable.agR(), ex);
            }
        }

        /// <summary>
        /// Добавление группы для вида работ определенной файловой структуры.
        /// </summary>
        /// <param name="groupId">Группа.</param>
        /// <param name="workId">Id-вида работ.</param>
        public static void Insert(System.Guid groupId, System.Guid workId, System.Data.IDbTransaction transaction = null)
        {
            // Adds one link row, with groupId bound under the aFO name and workId under aeK.
            DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
            try
            {
                // With no caller transaction, the method opens its own ReadCommitted transaction
                // on the accessor's connection and commits it itself. With a caller transaction,
                // it enlists in it and leaves commit or rollback to the caller.
                if (transaction == null)
                {
                    accessor.lhm = accessor.lhl.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    accessor.lhm = transaction;
                }

                accessor.lhn.InsertCommand = accessor.b();
                // The insert command must be enlisted in the same transaction explicitly; setting
                // the field alone does not attach it.
                accessor.lhn.InsertCommand.Transaction = accessor.lhm;
                DbAdapterHelper.AddParameter(accessor.lhn.InsertCommand, StringTable.aFO(), groupId, System.Data.DbType.Guid);
                DbAdapterHelper.AddParameter(accessor.lhn.InsertCommand, StringTable.aeK(), workId, System.Data.DbType.Guid);

                accessor.lhn.InsertCommand.ExecuteNonQuery();

                // Commits only a transaction this method opened; a transaction passed in by the
                // caller stays open.
                if (transaction == null)
                {
                    accessor.lhm.Commit();
                }
            }
            catch (System.Exception ex)
            {
                // Rolls back only a transaction this method owns, and only if one was assigned. A
                // caller's transaction is left for the caller to roll back. This path rethrows
                // without logging.
                if (transaction == null && accessor.lhm != null)
                    accessor.lhm.Rollback();
                throw new DataAccessException(StringTable.aUC(), ex);
            }
        }

        /// <summary>
        /// Удаление записи из таблицы видов работ файловой структуры.
        /// </summary>
        /// <param name="workId">Id-вида работ.</param>
        /// <param name="structureId">Id-файловой структуры.</param>
        public static void DeleteLink(System.Guid workId, System.Guid structureId, System.Data.IDbTransaction transaction = null)
        {
            DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    accessor.lhm = accessor.lhl.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    accessor.lhm = transaction;
                }

                accessor.lhn.DeleteCommand = accessor.C();
                accessor.lhn.DeleteCommand.Transaction = accessor.lhm;
                // workId is bound under aFO and structureId under aeK, so only the row matching
                // both values is targeted.
                DbAdapterHelper.AddParameter(accessor.lhn.DeleteCommand, StringTable.aFO(), workId, System.Data.DbType.Guid);
                DbAdapterHelper.AddParameter(accessor.lhn.DeleteCommand, StringTable.aeK(), structureId, System.Data.DbType.Guid);

                accessor.lhn.DeleteCommand.ExecuteNonQuery();

                if (transaction == null)
                {
                    accessor.lhm.Commit();
                }
            }
            catch (System.Exception ex)
            {
                if (transaction == null && accessor.lhm != null)
                    accessor.lhm.Rollback();
                // The log entry uses CSf while the thrown exception carries CSG, so the logged
                // text and the exception text can differ.
                Log.Error(StringTable.CSf(), ex);
                throw new DataAccessException(StringTable.CSG(), ex);
            }
        }

        /// <summary>
        /// Удаление записи о ресурсе для группировки.
        /// </summary>
        /// <param name="groupId">Id-группы.</param>
        public static void DeleteByKey(System.Guid groupId, System.Data.IDbTransaction transaction = null)
        {
            DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    accessor.lhm = accessor.lhl.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    accessor.lhm = transaction;
                }

                accessor.lhn.DeleteCommand = accessor.c();
                accessor.lhn.DeleteCommand.Transaction = accessor.lhm;
                // Only the aFO key is bound, so every row matching groupId is targeted, whatever
                // its other values.
                DbAdapterHelper.AddParameter(accessor.lhn.DeleteCommand, StringTable.aFO(), groupId, System.Data.DbType.Guid);

                accessor.lhn.DeleteCommand.ExecuteNonQuery();

                if (transaction == null)
                {
                    accessor.lhm.Commit();
                }
            }
            catch (System.Exception ex)
            {
                if (transaction == null && accessor.lhm != null)
                    accessor.lhm.Rollback();
                Log.Error(StringTable.CSg(), ex);
                throw new DataAccessException(StringTable.CSg(), ex);
            }
        }

        /// <summary>
        /// Удаление всех видов работ у файловой структуры.
        /// </summary>
        /// <param name="structureId">Id-файловой структуры.</param>
        public static void DeleteByParent(System.Guid structureId, System.Data.IDbTransaction transaction = null)
        {
            DataAccessor accessor = new DataAccessor(DbConnectionManager.Connection);
            try
            {
                if (transaction == null)
                {
                    accessor.lhm = accessor.lhl.BeginTransaction(System.Data.IsolationLevel.ReadCommitted);
                }
                else
                {
                    accessor.lhm = transaction;
                }

                accessor.lhn.DeleteCommand = accessor.D();
                accessor.lhn.DeleteCommand.Transaction = accessor.lhm;
                // Only the aeK value is bound, so every row under the given structureId is
                // targeted in one statement.
                DbAdapterHelper.AddParameter(accessor.lhn.DeleteCommand, StringTable.aeK(), structureId, System.Data.DbType.Guid);

                accessor.lhn.DeleteCommand.ExecuteNonQuery();

                if (transaction == null)
                {
                    accessor.lhm.Commit();
                }
            }
            catch (System.Exception ex)
            {
                if (transaction == null && accessor.lhm != null)
                    accessor.lhm.Rollback();
                Log.Error(StringTable.CSH(), ex);
                throw new DataAccessException(StringTable.CSH(), ex);
            }
        }
    }
}
