/*
 * Creates, reads, updates and deletes meeting participants' representatives through a DAO built
 * over the same connection. Each write runs in its own ReadCommitted transaction and commits
 * before it returns. Failed writes are logged and rethrown wrapped in a new Exception, while a
 * failed read is logged and answered with an empty list.
 */
using GARTARO.CreditorMeetings.Core.Interfaces;
using GARTARO.CreditorMeetings.Data;
using GARTARO.CreditorMeetings.Data.Interfaces;
using log4net;
using OBVEVO.Domain.CreditorMeetings;
using System;
using System.Collections.Generic;
using System.Data;

namespace GARTARO.CreditorMeetings.Core
{
    public partial class CreditorRepresentativeController : ICreditorRepresentativeController
    {
        private static readonly ILog _log = LogManager.GetLogger(typeof(CreditorRepresentativeController));

        private readonly IDbConnection _conn;
        private readonly ICreditorRepresentativeDAO _credReprDAO;

        public CreditorRepresentativeController(IDbConnection conn)
        {
            this._conn = conn;
            // The DAO is given this same connection, and the transactions opened here are passed
            // to it on each call.
            this._credReprDAO = new CreditorRepresentativeDAO(conn);
        }

        /// <summary>
        /// Returns the same object it was given, with Id set to the new key as a string. A
        /// CreditorContactId that is not a valid Guid makes Guid.Parse throw inside the try, so it
        /// is rolled back, logged and wrapped like a database error.
        /// </summary>
        public CreditorRepresentativeRegister CreateRepresentative(CreditorRepresentativeRegister representative, Guid debtorId, Guid manProcId)
        {
            using (IDbTransaction tr = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    var mod = new CreditorRepresentative()
                    {
                        CreditorContactId = Guid.Parse(representative.CreditorContactId),
                        DebtorId = debtorId,
                        Document = representative.Document,
                        FullName = representative.FullName,
                        ManProcId = manProcId,
                        Status = representative.Status
                    };
                    Guid result = _credReprDAO.Create(mod, tr);
                    tr.Commit();
                    representative.Id = result.ToString();
                }
                catch (Exception ex)
                {
                    // Rollback comes before logging and the wrapped rethrow, so nothing from a
                    // failed create stays on the connection.
                    if (tr != null)
                        tr.Rollback();
                    _log.ErrorFormat("Ошибка при регистрации представителя участника собрания: {0}", ex);
                    throw new Exception("Ошибка при регистрации нового объекта имущества гражданина", ex);
                }
            }
            return representative;
        }

        /// <summary>
        /// Errors are logged and not passed on, so callers cannot tell a failed query from a debtor
        /// and creditor pair with no representatives.
        /// </summary>
        public IList<CreditorRepresentative> GetByDebtorIdByCreditorContactId(Guid debtorId, Guid creditorContactId)
        {
            try
            {
                _log.InfoFormat("Вызвали GetByDebtorIdByCreditorContactId: debtorId: {0}, creditorContactId: {1}", debtorId, creditorContactId);
                return _credReprDAO.GetByDebtorIdByCreditorContactId(debtorId, creditorContactId);
            }
            catch(Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка представителей: {0}", ex);
            }
            return new List<CreditorRepresentative>();
        }

        /// <summary>
        /// Returns the DAO's result only after the commit succeeds; any error is logged and
        /// rethrown wrapped.
        /// </summary>
        public bool UpdateRepresentative(CreditorRepresentative cr)
        {
            using (IDbTransaction tr = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    var result = _credReprDAO.UpdateRepresentative(cr, tr);
                    tr.Commit();
                    return result;
                }
                catch(Exception ex)
                {
                    _log.ErrorFormat("Ошибка при обновлении сведений о представителе участника собрания: {0}", ex);
                    throw new Exception("Ошибка при обновлении сведений о представителе участника собрания", ex);
                }
            }
        }

        /// <summary>
        /// Rolls back on any error before logging and rethrowing it wrapped, and returns the DAO's
        /// result only after the commit.
        /// </summary>
        public bool DeleteRepresentativeById(Guid representativeId)
        {
            using (IDbTransaction tr = _conn.BeginTransaction(IsolationLevel.ReadCommitted))
            { 
                try
                {
                    var result = _credReprDAO.DeleteRepresentativeById(representativeId, tr);
                    tr.Commit();
                    return result;
                }
                catch (Exception ex)
                {
                    if (tr != null)
                        tr.Rollback();
                    _log.ErrorFormat("Ошибка при удалении представителя участника собрания: {0}", ex);
                    throw new Exception("Ошибка при удалении представителя участника собрания", ex);
                }
            }
        }
    }
}
