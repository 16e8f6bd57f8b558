/*
 * Runs repository deletions for a procedure in one ReadCommitted transaction and commits only when
 * every step succeeds. SaveProcedure calls SaveMainRecord, which deletes by result.Id(), then
 * SaveSecondaryRecord, which deletes by result.ManagerId(), only when result.Succeeded() is false,
 * and then SaveExtras. Any exception rolls the transaction back and is rethrown. The step methods
 * are internal and take a transaction from the caller, so they can also run inside another
 * transaction.
 */
using System;
using System.Data;
using App.Dialogs2;
using Dialogs;

namespace App.Persistence
{
    public sealed class ProcedureSaveService : DbServiceBase
    {
        readonly CourtRepository courtRepository;

        public ProcedureSaveService(IDbConnection connection)
            : base(connection)
        {
            courtRepository = new CourtRepository(connection);
        }

        public void SaveProcedure(ProcedureResult result)
        {
            IDbTransaction dbTransaction = dbConnection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                this.SaveMainRecord(dbTransaction, result);
                if (!result.Succeeded())
                    this.SaveSecondaryRecord(dbTransaction, result);
                this.SaveExtras(dbTransaction, result);
                dbTransaction.Commit();
            }
            catch (Exception ex)
            {
                if (dbTransaction != null)
                    dbTransaction.Rollback();
                throw ex;
            }
        }

        internal void SaveMainRecord(IDbTransaction transaction, ProcedureResult result)
        {
            try
            {
                this.courtRepository.DeleteRecord(transaction, result.Id());
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось вcтавить регион", x);
            }
        }

        internal void SaveSecondaryRecord(IDbTransaction transaction, ProcedureResult result)
        {
            try
            {
                // This repeats the caller's check, so the delete by debtor id is also skipped on
                // success when this method is called directly.
                if (result.Succeeded())
                    return;
                this.courtRepository.DeleteByDebtorId(transaction, result.ManagerId());
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось вcтавить город", x);
            }
        }

        internal void SaveExtras(IDbTransaction transaction, ProcedureResult result)
        {
        }
    }
}
