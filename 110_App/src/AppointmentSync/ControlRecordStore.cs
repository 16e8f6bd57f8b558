/*
 * Reads and writes ControlTypeDataSet through a DebtExchangeAdapter. LoadByGuid fills the dataset
 * from the adapter's SelectCommand with an @id parameter, and LoadAllRecords uses its
 * SecondaryCommand. SaveChanges and InsertRecords push dataset changes with DataAdapter.Update
 * inside a ReadCommitted transaction begun on the adapter's connection, committing on success and
 * rolling back when the transaction exists and an error occurs. Errors inside each try block are
 * rethrown as DataAccessException.
 */
using App.Data2;
using App.Data4;
using DataSync;
using System;
using System.Data;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ControlRecordStore
    {
        private static readonly log4net.ILog log = AmaCore.LogFactory.GetLogger();

        #region Общие методы

        /// <summary>
        /// Функция загрузки данных справочника "Общерегулирующие правила"
        /// </summary>
        /// <returns>ControlTypeDataSet</returns>
        public static ControlTypeDataSet LoadByGuid(Guid id)
        {
            // A warning naming the class is logged on each call, outside the try block.
            log.WarnFormat("dmessage{0}", typeof(ControlRecordStore).Name);
            DebtExchangeAdapter pDataAdapter = null;

            try
            {
                pDataAdapter = new DebtExchangeAdapter(DbConnectionManager.Connection);
                // The @id parameter is added before the adapter's SelectCommand is given to the
                // inner DataAdapter for Fill.
                DbAdapterHelper.AddValueParameter(((AdapterBase)pDataAdapter).SelectCommand, "@id", id);

                // Новые данные
                var pDataSet = new ControlTypeDataSet();

                // Выполнить запрос
                pDataAdapter.DataAdapter.SelectCommand = ((AdapterBase)pDataAdapter).SelectCommand;

                // Загрузка данных
                pDataAdapter.DataAdapter.Fill(pDataSet);

                return pDataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка доступа или формирования данных класса 'control_nd'", ex);
            }
        }


        /// <summary>
        /// Функция загрузки данных справочника "Общерегулирующие правила"
        /// </summary>
        /// <returns>ControlTypeDataSet</returns>
        public static ControlTypeDataSet LoadAllRecords()
        {
            DebtExchangeAdapter pDataAdapter = null;

            try
            {
                // Same adapter as LoadByGuid, but the unfiltered SecondaryCommand is used, so no
                // parameter is added.
                pDataAdapter = new DebtExchangeAdapter(DbConnectionManager.Connection);

                // Новые данные
                ControlTypeDataSet pDataSet = new ControlTypeDataSet();

                // Выполнить запрос
                pDataAdapter.DataAdapter.SelectCommand = pDataAdapter.SecondaryCommand;

                // Загрузка данных
                pDataAdapter.DataAdapter.Fill(pDataSet);

                return pDataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка доступа или формирования данных класса 'control_nd'", ex);
            }
        }
        #endregion

        /// <summary>
        /// Функция обновления данных справочника "Общерегулирующие правила"
        /// </summary>
        /// <param name="dataSet">Обновляемый источник ControlTypeDataSet</param>
        public static void SaveChanges(ControlTypeDataSet dataSet)
        {
            DebtExchangeAdapter pDataAdapter = null;
            try
            {
                pDataAdapter = new DebtExchangeAdapter(DbConnectionManager.Connection);

                // Подготовка к обновлению данных
                pDataAdapter.DataAdapter.UpdateCommand = pDataAdapter.UpdateCommand;

                // Задать транзакцию соденинению
                pDataAdapter.Transaction = pDataAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // Задать транзакцию объектам обновления ссылочной цепочки документов
                pDataAdapter.DataAdapter.UpdateCommand.Transaction = pDataAdapter.Transaction;
                // Update sends modified rows through UpdateCommand and added rows through
                // InsertCommand, so both are bound to the same transaction and commit or roll back
                // together.
                pDataAdapter.DataAdapter.InsertCommand.Transaction = pDataAdapter.Transaction;

                // Обновить данные        
                pDataAdapter.DataAdapter.Update(dataSet);
                // Nothing is visible to other ReadCommitted readers until this commit.
                pDataAdapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                // Откат транзакции
                if (pDataAdapter.Transaction != null)
                {
                    // Rollback runs only when a transaction was started; the original error is
                    // then wrapped and rethrown.
                    pDataAdapter.Transaction.Rollback();
                }

                throw new DataAccessException("Ошибка обновления данных класса 'control_nd'", ex);
            }
        }

        /// <summary>
        /// Функция добавления данных справочника "Общерегулирующие правила"
        /// </summary>
        /// <param name="dataSet">Обновляемый источник ControlTypeDataSet</param>
        /// <param name="connection">Соденинение с БД</param>
        public static void InsertRecords(ControlTypeDataSet dataSet, IDbConnection connection = null)
        {
            // A null connection falls back to the shared DbConnectionManager connection, so
            // callers may insert on a connection of their own.
            if (connection == null)
                connection = DbConnectionManager.Connection;

            DebtExchangeAdapter pDataAdapter = null;
            try
            {
                pDataAdapter = new DebtExchangeAdapter(connection);

                // Подготовка к добавлени данных
                pDataAdapter.DataAdapter.InsertCommand = pDataAdapter.InsertCommand;

                // Задать транзакцию соденинению
                pDataAdapter.Transaction = pDataAdapter.Connection.BeginTransaction(IsolationLevel.ReadCommitted);

                // Задать транзакцию объектам добавления данных
                pDataAdapter.DataAdapter.InsertCommand.Transaction = pDataAdapter.Transaction;

                // Добавить данные        
                pDataAdapter.DataAdapter.Update(dataSet);
                // The inserts commit as one unit, so a failure on any row rolls back all rows of
                // this call.
                pDataAdapter.Transaction.Commit();
            }
            catch (Exception ex)
            {
                // Откат транзакции
                if (pDataAdapter.Transaction != null)
                {
                    pDataAdapter.Transaction.Rollback();
                }

                throw new DataAccessException("Ошибка добавления данных класса 'control_nd'", ex);
            }
        }
    }
}
