/*
 * Loads rows into a ControlDataSet through a RecordAdapter2 on the shared DbConnectionManager
 * connection. LoadAll fills the dataset from the adapter's SecondaryCommand. LoadByPerson fills it
 * from the adapter's SelectCommand, filtered by a Guid parameter and optionally joined to a
 * caller's transaction. Errors inside either try block are rethrown as DataAccessException.
 */
using App.Data2;
using App.Data4;
using CreditorRegistry;
using DataSync;
using System;
using System.Data;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ControlPersonLoader
    {
        private static readonly log4net.ILog log = AmaCore.LogFactory.GetLogger();

        /// <summary>
        /// Метод загрузки записей таблицы "ref_observed_subject"
        /// </summary>
        public static ControlDataSet LoadAll()
        {
            try
            {
                // подготовка запроса к бд
                var query = new RecordAdapter2(ref DbConnectionManager.Connection);

                // Новые данные
                var ds = new ControlDataSet();

                // Выполнить запрос
                query.DataAdapter.SelectCommand = query.SecondaryCommand;

                // Заполнить данные
                query.DataAdapter.Fill(ds);

                return ds;
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception, so the database error
                // stays visible to callers.
                throw new DataAccessException("Ошибка доступа или формирования данных класса 'refobs", ex);
            }
        }

        /// <summary>
        /// Метод загрузки данных таблицы refobs
        /// </summary>
        public static ControlDataSet LoadByPerson(Guid id, IDbTransaction transaction = null)
        {
            // A warning naming the class is logged on every call, before the try block, so it is
            // written even when the load later fails.
            log.WarnFormat("dmessage{0}", typeof(ControlPersonLoader).Name);
            try
            {
                // подготовка запроса к бд
                var query = new RecordAdapter2(ref DbConnectionManager.Connection);

                // Новые данные
                var ds = new ControlDataSet();

                // Выполнить запрос
                query.DataAdapter.SelectCommand = ((AdapterBase)query).SelectCommand;
                // The caller's transaction is attached to the read; with the default null the
                // command runs without one.
                query.DataAdapter.SelectCommand.Transaction = transaction;
                // The Guid is converted by RecordHelper.ToDbValue before it is bound as @ss.
                DbAdapterHelper.AddValueParameter(query.DataAdapter.SelectCommand, "@ss", RecordHelper.ToDbValue((object)id));

                // Заполнить данные
                query.DataAdapter.Fill(ds);

                return ds;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка доступа или формирования данных класса 'refobs", ex);
            }
        }
    }
}
