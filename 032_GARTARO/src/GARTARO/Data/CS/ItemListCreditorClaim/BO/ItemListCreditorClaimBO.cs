/*
 * Provides static read and write access to the links between claims and pledged items. Each public
 * method builds its own DAO on the shared DB.g_Connection and runs one DAO command. Reads return
 * models filled column by column, an adapter-filled container, or a single parsed scalar. Writes
 * accept an optional caller transaction and otherwise open and commit their own. Every public
 * method wraps a failure in BOException with the original as the inner exception. All of them
 * except the link creation log the error first through the class logger.
 */
using GARTARO.Data.CS.ItemListCreditorClaim.DAO;
using GARTARO.Data.CS.ItemListCreditorClaim.Models;
using log4net;
using Npgsql;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.Data.CS.ItemListCreditorClaim.BO
{
    /// <summary>
    ///  Класс для работы с БД для объекта - Перечень залогового имущества по требованию
    /// </summary>
    public class ItemListCreditorClaimBO
    {
        /// <summary>
        /// Обработка данных моделей
        /// </summary>
        /// <param name="reader">Строка</param>
        /// <returns>Модели</returns>
        static ItemAndClaimInfoModel FillModels(IDataReader reader)
        {
            // Columns are matched by name, not position, so the query may return them in any order
            // and unknown columns are ignored. A NULL column is skipped and leaves that property
            // at its default value.
            ItemAndClaimInfoModel curModel = new ItemAndClaimInfoModel();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (reader.IsDBNull(i))
                    continue;

                string colName = reader.GetName(i);

                switch (colName)
                {
                    case "item_id":
                        curModel.ItemId = reader.GetGuid(i);
                        break;
                    case "claim_id":
                        curModel.ClaimId = reader.GetGuid(i);
                        break;
                    case "claim_queue":

                        // The queue value is accepted as either a byte or a 16-bit integer,
                        // because the boxed type depends on how the provider reports the column.
                        // Any other type leaves ClaimQueue unset without an error. Example: a
                        // short 2 is stored as 2.
                        object valueObject = reader.GetValue(i);
                        if (valueObject is byte)
                        {
                            curModel.ClaimQueue = (byte)valueObject;
                        }
                        else if (valueObject is short)
                        {
                            curModel.ClaimQueue = (short)valueObject;
                        }

                        break;
                    case "claim_creditor_name":
                        curModel.ClaimCreditor = reader.GetString(i);
                        break;
                    case "claim_commitment":
                        curModel.ClaimAppointment = reader.GetString(i);
                        break;
                    case "claim_sum":
                        curModel.ClaimAmount = reader.GetDecimal(i);
                        break;
                    case "claim_date":
                        curModel.ClaimDate = reader.GetDateTime(i);
                        break;

                    default:
                        break;
                }
            }

            return curModel;
        }


        /// <summary>
        /// Метод для получения записей по id залогового имущества
        /// </summary>
        /// <param name="itemId">id залогового имущества</param>
        /// <returns>Записи</returns>
        public static List<ItemAndClaimInfoModel> GetAllWithInfoByitemId(Guid itemId)
        {
            // Returns one model per row for the given item. A query with no rows gives an empty
            // list, not null.
            try
            {
                var objects = new List<ItemAndClaimInfoModel>();

                var dao = new ItemListCreditorClaimDAO(DB.g_Connection);
                // The command comes from the DAO and is disposed after use. The reader is closed
                // before the list is returned, so the shared connection is free for the next
                // command.
                using (IDbCommand mCommand = dao.SelectAllWithInfoByitemId)
                {
                    mCommand.AddParameterWithValue("@item_id", itemId, DbType.Guid);

                    using (IDataReader reader = mCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            objects.Add(FillModels(reader));
                        }
                    }

                    return objects;
                }
            }
            catch (Exception e)
            {
                // Any failure is logged and rethrown as BOException, including connection,
                // parameter or column-type errors raised while filling models.
                log.Error("Произошла ошибка при получении объектов по id", e);
                throw new BOException("Произошла ошибка при получении объектов по id", e);
            }
        }

        /// <summary>
        /// Метод для получения перечня залогового имущества по id требования
        /// </summary>
        /// <param name="claimId">Id требования</param>
        /// <returns>Перечень залогового имущества по требованию</returns>
        public static ItemListCreditorClaimDS GetAllByClaimId(Guid claimId)
        {
            // Unlike the reader-based methods, this one assigns the DAO's select command to its
            // data adapter, adds the claim id, and fills a new ItemListCreditorClaimDS, which is
            // returned whole.
            ItemListCreditorClaimDAO objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);

            try
            {
                var dataOut = new ItemListCreditorClaimDS();

                objDAO.oleDBDA.SelectCommand = objDAO.SelectAllByClaimIdCommand;
                objDAO.oleDBDA.SelectCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);
                objDAO.oleDBDA.Fill(dataOut);

                return dataOut;
            }
            catch (Exception e)
            {
                log.Error("Произошла ошибка при получении залогового имущества по требованию", e);
                throw new BOException("Произошла ошибка при получении залогового имущества по требованию", e);
            }
        }

        /// <summary>
        /// Метод для получения количества привязанного к требованию залогового имущества
        /// </summary>
        /// <param name="claimId">Id требования</param>
        /// <returns>Количество записей</returns>
        public static long GetCountByClaimId(Guid claimId)
        {
            try
            {
                var objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);
                using (IDbCommand mCommand = objDAO.CountByClaimId)
                {
                    mCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);

                    // The scalar's boxed type depends on the provider and the query, so int and
                    // long are unboxed directly. Any other value is parsed from its text, and text
                    // that does not parse as int gives 0. Example: a decimal 4 becomes "4" and
                    // returns 4.
                    var countObject = mCommand.ExecuteScalar();
                    if (countObject is int)
                    {
                        return (int)countObject;
                    }
                    else if (countObject is long)
                    {
                        return (long)countObject;
                    }

                    int.TryParse(countObject.ToString(), out int result);
                    return result;
                }
            }
            catch (Exception e)
            {
                log.Error("Произошла ошибка при получении количества записей по требованию", e);
                throw new BOException("Произошла ошибка при получении количества записей по требованию", e);
            }
        }

        /// <summary>
        /// Метод для получения суммы исторического учета по требованию
        /// </summary>
        /// <param name="claimId">Id требования</param>
        /// <returns>Сумма исторического учета по требованию</returns>
        public static decimal GetSumHistByClaimId(Guid claimId)
        {
            try
            {
                var objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);
                using (IDbCommand mCommand = objDAO.GetSumHistbyClaimIdCommand)
                {
                    mCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);

                    // The scalar goes through its string form. ToString and TryParse both use the
                    // current culture, so the decimal separator survives the round trip. A value
                    // whose text does not parse as decimal returns 0 instead of throwing.
                    decimal.TryParse(mCommand.ExecuteScalar().ToString(), out decimal result);
                    return result;
                }
            }
            catch (Exception e)
            {
                log.Error("Произошла ошибка при получении количества записей по требованию", e);
                throw new BOException("Произошла ошибка при получении количества записей по требованию", e);
            }
        }

        /// <summary>
        /// Метод для добавления связи между залоговым имуществом и требованием
        /// </summary>
        /// <param name="claimId">Id требования</param>
        /// <param name="itemId">Id залогового имущества</param>
        public static void CreateNewLinkBetweenClaimAndItem(Guid claimId, Guid itemId, IDbTransaction tr = null)
        {
            ItemListCreditorClaimDAO objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);

            try
            {
                // Without a caller transaction, the method opens a read-committed transaction on
                // the DAO's connection, owns it, and commits it itself. With a caller transaction,
                // it only enlists in it and leaves commit or rollback to the caller, so several
                // link changes can succeed or fail together.
                if (tr == null)
                {
                    objDAO.trans = objDAO.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    objDAO.trans = tr;
                }

                objDAO.oleDBDA.InsertCommand = objDAO.InsertByClaimIdAndItemIdCommand;
                // Binding the insert to the chosen transaction keeps it inside the same unit of
                // work as any other commands in that transaction.
                objDAO.oleDBDA.InsertCommand.Transaction = objDAO.trans;

                objDAO.oleDBDA.InsertCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);
                objDAO.oleDBDA.InsertCommand.AddParameterWithValue("@item_id", itemId, DbType.Guid);
                objDAO.oleDBDA.InsertCommand.ExecuteNonQuery();

                if (tr == null)
                {
                    objDAO.trans.Commit();
                }
            }
            catch (Exception e)
            {
                // Only a transaction this method opened is rolled back. The null-conditional
                // covers BeginTransaction itself throwing, when no transaction exists yet. This
                // path wraps the error without logging it, unlike the delete methods.
                if (tr == null)
                {
                    objDAO.trans?.Rollback();
                }

                throw new BOException("Ошибка при создании связи между требованием и залоговым имуществом", e);
            }
        }

        /// <summary>
        /// Метод для удаления связи между залоговым имуществом и требованием
        /// </summary>
        /// <param name="claimId">Id требования</param>
        /// <param name="itemId">Id залогового имущества</param>
        public static void DeleteLinkBetweenClaimAndItem(Guid claimId, Guid itemId, IDbTransaction tr = null)
        {
            ItemListCreditorClaimDAO objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);

            try
            {
                // Transaction ownership follows the same rule as link creation: an own transaction
                // is committed or rolled back here, and a caller's transaction is left untouched.
                if (tr == null)
                {
                    objDAO.trans = objDAO.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    objDAO.trans = tr;
                }

                objDAO.oleDBDA.DeleteCommand = objDAO.DeleteByClaimIdAndItemIdCommand;
                objDAO.oleDBDA.DeleteCommand.Transaction = objDAO.trans;
                objDAO.oleDBDA.DeleteCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);
                objDAO.oleDBDA.DeleteCommand.AddParameterWithValue("@item_id", itemId, DbType.Guid);
                // The number of affected rows is not checked, so deleting a link that does not
                // exist completes and commits without an error.
                objDAO.oleDBDA.DeleteCommand.ExecuteNonQuery();

                if (tr == null)
                {
                    objDAO.trans.Commit();
                }
            }
            catch (Exception e)
            {
                if (tr == null)
                {
                    objDAO.trans?.Rollback();
                }
                log.Error("Произошла ошибка при удалении связи между требованием и залоговым имуществом", e);
                throw new BOException("Произошла ошибка при удалении между требованием и залоговым имуществом", e);
            }
        }


        /// <summary>
        /// Метод для удаления связи требования с залоговым имуществом (удаляется все записи по требованию)
        /// </summary>
        /// <param name="claimId">Id требования</param>
        public static void DeleteAllByClaimId(Guid claimId, IDbTransaction tr = null)
        {
            ItemListCreditorClaimDAO objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);

            try
            {
                // With its own transaction, this method commits only after the delete runs.
                // Passing a caller transaction lets the claim's links be removed together with
                // other claim changes and rolled back as one.
                if (tr == null)
                {
                    objDAO.trans = objDAO.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    objDAO.trans = tr;
                }

                objDAO.oleDBDA.DeleteCommand = objDAO.DeleteAllByClaimIdCommand;
                objDAO.oleDBDA.DeleteCommand.Transaction = objDAO.trans;
                objDAO.oleDBDA.DeleteCommand.AddParameterWithValue("@claim_id", claimId, DbType.Guid);
                // The affected row count is ignored, so a claim with no linked items passes
                // without an error.
                objDAO.oleDBDA.DeleteCommand.ExecuteNonQuery();

                if (tr == null)
                {
                    objDAO.trans.Commit();
                }
            }
            catch (Exception e)
            {
                if (tr == null)
                {
                    objDAO.trans?.Rollback();
                }
                log.Error("Произошла ошибка при удалении связи требования с залоговым имуществом", e);
                throw new BOException("Произошла ошибка при удалении связи требования с залоговым имуществом", e);
            }
        }

        /// <summary>
        /// Метод для удаления связи залогового имущества с требованиями (удаляются все записи по залоговому имуществу)
        /// </summary>
        /// <param name="itemId">Id залогового имущества</param>
        public static void DeleteAllByItemId(Guid itemId, IDbTransaction tr = null)
        {
            ItemListCreditorClaimDAO objDAO = new ItemListCreditorClaimDAO(DB.g_Connection);

            try
            {
                if (tr == null)
                {
                    // Uses the same ownership rule as the other write methods: the transaction is
                    // opened here only when the caller passes none.
                    objDAO.trans = objDAO.conn.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    objDAO.trans = tr;
                }

                objDAO.oleDBDA.DeleteCommand = objDAO.DeleteAllByItemIdCommand;
                objDAO.oleDBDA.DeleteCommand.Transaction = objDAO.trans;
                objDAO.oleDBDA.DeleteCommand.AddParameterWithValue("@item_id", itemId, DbType.Guid);
                // The affected row count is ignored, so an item with no linked claims passes
                // without an error.
                objDAO.oleDBDA.DeleteCommand.ExecuteNonQuery();

                if (tr == null)
                {
                    objDAO.trans.Commit();
                }
            }
            catch (Exception e)
            {
                if (tr == null)
                {
                    objDAO.trans?.Rollback();
                }
                log.Error("Произошла ошибка при удалении связи залогового имущества с требованиями", e);
                throw new BOException("Произошла ошибка при удалении связи залогового имущества с требованиями", e);
            }
        }

        /// <summary>
        /// Лог
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(ItemListCreditorClaimBO));
    }
}
