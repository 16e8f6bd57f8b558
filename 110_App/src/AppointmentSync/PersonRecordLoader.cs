/*
 * Loads a DebtorTable for one Guid through a DatamartProcedureAdapter on the shared
 * DbConnectionManager connection. The adapter's SelectCommand is used with the id bound as @csnd.
 * A warning naming the class is logged on every call, and errors inside the try block are rethrown
 * as DataAccessException with the original as the inner exception.
 */
using App.Data2;
using App.Data4;
using DataSync;
using System;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class PersonRecordLoader
    {
        private static readonly log4net.ILog log = AmaCore.LogFactory.GetLogger();

        #region Общие методы

        /// <summary>
        /// Функция загрузки данных справочника "Виды контроля по НД"
        /// </summary>
        /// <returns>DebtorTable</returns>
        public static DebtorTable LoadByGuid(Guid id)
        {
            log.WarnFormat("dmessage{0}", typeof(PersonRecordLoader).Name);
            DatamartProcedureAdapter pDataAdapter = null;

            try
            {
                pDataAdapter = new DatamartProcedureAdapter(DbConnectionManager.Connection);

                pDataAdapter.DataAdapter.SelectCommand = ((AdapterBase)pDataAdapter).SelectCommand;
                // The parameter is added after SelectCommand is handed to the inner DataAdapter,
                // on the same command that Fill then runs.
                DbAdapterHelper.AddValueParameter(pDataAdapter.DataAdapter.SelectCommand, "@csnd", id);

                // Новые данные
                var pDataSet = new DebtorTable();

                // Загрузка данных
                pDataAdapter.DataAdapter.Fill(pDataSet);

                return pDataSet;
            }
            catch (Exception ex)
            {
                throw new DataAccessException("Ошибка доступа или формирования данных класса 'AuthorityStandardClass'", ex);
            }
        }
        #endregion
    }
}
