/*
 * Creates, reads, updates and removes creditor representative records for a debtor and procedure
 * by passing each call to a CreditorRepresentativeAdapter built over the injected connection. Each
 * write method opens its own ReadCommitted transaction on that shared connection and hands it to
 * the adapter call. It commits on success; on failure it logs the exception and rethrows it
 * wrapped in a new Exception. The read method does not throw: it logs any failure and returns an
 * empty list.
 */
using System;
using System.Collections.Generic;
using System.Data;
using App.Messages;
using App.Records;
using log4net;
using OBVEVO.Domain.CreditorMeetings;

namespace App.Exposure
{
    public class CreditorRepresentativeRepository : ICreditorRepresentativeService
    {
        private readonly IDbConnection _connection;
        private readonly ICreditorRepresentativeRepository _creditorRepresentativeAccessor;
        private static readonly ILog _logger = LogManager.GetLogger(typeof(CreditorRepresentativeRepository));
        
        public CreditorRepresentativeRepository(IDbConnection connection)
        {
            _connection = connection;
            // The adapter is built over the same connection, so the transactions opened below
            // belong to the connection the adapter uses.
            _creditorRepresentativeAccessor = new CreditorRepresentativeAdapter(connection);
        }

        /// <summary>
        /// Copies the message fields into a new entity bound to debtorId and manProcId, inserts it
        /// and commits. The generated Guid is then written as a string into the Id of the same
        /// message object that is returned.
        /// </summary>
        public CreditorRepresentativeRegister RegisterRepresentative(CreditorRepresentativeRegister creditorRepresentativeRegister, Guid debtorId, Guid manProcId)
        {
            using (IDbTransaction tran = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    // Guid.Parse throws on a null or malformed CreditorContactId; because this
                    // runs inside the try, that failure also rolls back and is rethrown wrapped.
                    var creditorRepresentative = new CreditorRepresentative
                    {
                         CreditorContactId = Guid.Parse(creditorRepresentativeRegister.CreditorContactId),
                         DebtorId = debtorId,
                         Document = creditorRepresentativeRegister.Document,
                         FullName = creditorRepresentativeRegister.FullName,
                         ManProcId = manProcId,
                         Status = creditorRepresentativeRegister.Status
                    };
                    Guid id = _creditorRepresentativeAccessor.Insert(creditorRepresentative, tran);
                    tran.Commit();
                    // Id is assigned only after a successful commit, so a failed insert or commit
                    // leaves the message's previous Id untouched.
                    creditorRepresentativeRegister.Id = id.ToString();
                }
                catch (Exception e)
                {
                    if (tran != null) tran.Rollback();
                    _logger.ErrorFormat("Помилка CreateCreditorRepresentative {0}", e);
                    throw new Exception("Помилка при створенні запису в таблиці M_CreditorRepresentative", e);
                }
            }
            return creditorRepresentativeRegister;
        }
        
        /// <summary>
        /// Any exception from the adapter is logged and turned into an empty list, so callers
        /// cannot tell a failed read from a procedure with no representatives.
        /// </summary>
        public IList<CreditorRepresentative> GetRepresentatives(Guid debtorId, Guid manProcId)
        {
             try
             {
                _logger.InfoFormat("GetCreditorRepresentativesByDebtorId(debtorId {0}, manProcId {1})",debtorId,manProcId);
                return _creditorRepresentativeAccessor.GetByMeetingAndRole(debtorId,manProcId);
             }
             catch (Exception e)
             {
                 _logger.ErrorFormat("Помилка GetCreditorRepresentativesByDebtorId {0}",e);
             }
             return new List<CreditorRepresentative>();
        }

        /// <summary>
        /// Runs the adapter's Update for the given entity inside a transaction, commits, and
        /// returns the adapter's boolean result; errors are logged and rethrown wrapped.
        /// </summary>
        public bool IsValid(CreditorRepresentative creditorRepresentative)
        {
            using (IDbTransaction tran = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    var result = _creditorRepresentativeAccessor.Update(creditorRepresentative, tran);
                    tran.Commit();
                    return result;
                }
                catch (Exception e)
                {
                    _logger.ErrorFormat("Помилка UpdateCreditorRepresentative {0}",e);
                    throw new Exception("Помилка при оновленні запису в таблиці M_CreditorRepresentative", e);
                }
            }
        }

        /// <summary>
        /// Runs the adapter's Remove for the given id inside a transaction, commits, and returns
        /// the adapter's boolean result. On error it rolls back, logs, and rethrows wrapped.
        /// </summary>
        public bool Exists(Guid id)
        {
            using (IDbTransaction tran = _connection.BeginTransaction(IsolationLevel.ReadCommitted))
            {
                try
                {
                    var result = _creditorRepresentativeAccessor.Remove(id, tran);
                    tran.Commit();
                    return result;
                }
                catch (Exception e)
                {
                    if (tran != null) tran.Rollback();
                    _logger.ErrorFormat("Помилка DeleteCreditorRepresentative {0}",e);
                    throw new Exception("Помилка при видаленні запису із таблиці M_CreditorRepresentative", e);
                }
            }
        }
    }
}
