/*
 * Static entry points that persist, load and delete creditor statements through ACAPStatementDAO.
 * Each method resolves its connection with GetUsingConnection: the caller's connection first, then
 * the transaction's connection, otherwise a new one opened from configuration. Only that last kind
 * is disposed in the finally block. Save and delete pair the statement write with the matching
 * EFRSB demand write in one transaction. That transaction is either the caller's, which the caller
 * commits, or a local ReadCommitted one that is committed here and rolled back on any exception.
 */
using System;
using System.Collections.Generic;
using System.Data;

using GARTARO.CreditorRegistry.Data.DAO;
using GARTARO.CreditorRegistry.DataSets;
using GARTARO.CreditorRegistry.Models;
using GARTARO.DBHelpers;
using GARTARO.EFRSB.DB.Models;
using log4net;

namespace GARTARO.CreditorRegistry.Controllers
{
    public static class StatementDataController
    {
        public static void SaveStatement(CreditorStatementInfo statementInfo, IDbConnection conn = null, IDbTransaction tr = null)
        {
            if (statementInfo == null)
                throw new ArgumentNullException(nameof(statementInfo));
            #region Подготовка

            IDbConnection workConn = null;
            IDbTransaction localTr = null;
            try
            {
                workConn = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(workConn);
                // Insert or update is chosen by whether a row with this Id already exists; a
                // statement carrying a newly generated Guid that is not yet stored takes the
                // insert path with Add and AddEfrsbDemandByStatementInfo.
                var isInsert = !acapStatementDAO.ExistWithId(statementInfo.Id);
                // начало транзакции было вперед обработки. В подготовке проверка БД выполнялась в той же транзакции и вызывала deadlock
                localTr = tr ?? workConn.BeginTransaction(IsolationLevel.ReadCommitted);
                #endregion

                #region Работа

                if (isInsert)
                {
                    acapStatementDAO.Add(statementInfo, localTr);
                    acapStatementDAO.AddEfrsbDemandByStatementInfo(statementInfo, localTr);
                }
                else
                {
                    acapStatementDAO.Update(statementInfo, statementInfo.Id, localTr);
                    acapStatementDAO.UpdateEfrsbDemandByStatementInfo(statementInfo, localTr);
                }

                // Only a transaction opened here is committed here; with a caller-supplied tr,
                // commit and rollback stay with the caller.
                if (tr == null)
                    localTr.Commit();

                #endregion
            }
            catch
            {
                // localTr is still null when the exception comes before BeginTransaction, for
                // example from the existence check, so there is nothing to roll back then.
                if (localTr != null && tr == null)
                    localTr.Rollback();
                throw;
            }
            finally
            {
                // conn is still null here only when GetUsingConnection opened a fresh connection.
                // A caller's connection, or one taken from tr, has been written back into conn and
                // is left open.
                if (conn == null)
                    workConn?.Dispose();
            }
        }

        public static CreditorStatementInfo LoadStatementById(Guid id, IDbConnection conn = null,
            IDbTransaction tr = null)
        {
            IDbConnection connAdapter = null;
            try
            {
                connAdapter = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(connAdapter);
                return acapStatementDAO.GetById(id, tr);
            }
            finally
            {
                if (conn == null)
                    connAdapter?.Dispose();
            }
        }
        public static IEnumerable<CreditorStatementSectionInfo> GetStatementsByManprocIdForRTK(Guid manprocId, IDbConnection conn = null
            , IDbTransaction tr = null)
        {
            IDbConnection connAdapter = null;
            try
            {
                connAdapter = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(connAdapter);
                return acapStatementDAO.GetCreditorClaimStatementsForGridByManProcId(manprocId, tr);
            }
            catch (Exception ex)
            {
                // Any failure is rethrown with a message naming the RTK section list, and the DAO
                // exception is kept as InnerException.
                throw new Exception($"Произошла ошибка при получении списка заявлений кредиторов для раздела РТК.", ex);
            }
            finally
            {
                if (conn == null)
                    connAdapter?.Dispose();
            }
        }
        public static void DeleteStatementById(Guid id, IDbConnection conn = null, IDbTransaction tr = null)
        {
            IDbConnection workingConn = null;
            IDbTransaction localTr = null;
            try
            {
                workingConn = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(workingConn);
                // The statement row and its EFRSB demand are removed in the same transaction, so
                // with a local transaction a failure in either delete undoes both.
                localTr = tr ?? workingConn.BeginTransaction(IsolationLevel.ReadCommitted);
                acapStatementDAO.DeleteById(id, localTr);
                acapStatementDAO.DeleteEfrsbDemandByStatementId(id,localTr);
                if (tr == null)
                    localTr.Commit();
            }
            catch
            {
                if (localTr != null && tr == null)
                    localTr.Rollback();
                throw;
            }
            finally
            {
                if (conn == null)
                    workingConn?.Dispose();
            }
        }

        public static ACAPStatementDS GetAcapStatementDSByManProcId(Guid manProcId, IDbConnection conn = null, IDbTransaction tr = null)
        {
            IDbConnection dbConn = null;
            try
            {
                dbConn = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(dbConn);
                return acapStatementDAO.GetAcapStatementDSByManProcId(manProcId, tr);
            }
            finally
            {
                if (conn == null)
                    dbConn?.Dispose();
            }
        }

        public static void AddAcapStatementsByDS(ACAPStatementDS ds, IDbConnection conn = null, IDbTransaction tr = null)
        {
            IDbConnection dbConn = null;
            try
            {
                dbConn = GetUsingConnection(ref conn, tr);
                var acapStatementDAO = new ACAPStatementDAO(dbConn);
                // No local transaction is opened; tr is passed to the DAO as given, possibly null.
                acapStatementDAO.InsertAcapStatementDS(ds, tr);
            }
            finally
            {
                if (conn == null)
                    dbConn?.Dispose();
            }
        }

        /// <summary>
        /// conn is taken by ref so that tr.Connection can be written back to it; the caller's
        /// finally block then sees a non-null conn and does not dispose a connection it does not
        /// own. A supplied connection that is not open is rejected rather than opened, and only a
        /// configuration connection is opened here.
        /// </summary>
        private static IDbConnection GetUsingConnection(ref IDbConnection conn, IDbTransaction tr)
        {
            IDbConnection workingConn = null;
            if (conn == null && tr != null && tr.Connection != null)
                conn = tr.Connection;
            if (conn != null && conn.State != ConnectionState.Open)
                throw new InvalidOperationException("Подключение к базе данных не открыто.");

            if (conn != null)
                workingConn = conn;
            else
                workingConn = DbConnectionUtils.GetAndOpenConnectionByConfig();
            return workingConn;
        }
    }
}
