/*
 * Creates a placeholder debtor and a procedure linked to it in one ReadCommitted transaction. The
 * constructor looks up the system user id and passes debtorId to the result, using the
 * repository's default record id instead when result.DebtorId() reports Guid.Empty.
 * CreateProcedure inserts the debtor, then the procedure built from the same result, commits, and
 * returns that result; any failure rolls back and rethrows.
 */
namespace App.Dialogs2
{
    using System;
    using System.Data;
    using App.Persistence;
    using Dialogs;

    public sealed class ProcedureCreator
    {
        readonly IDbConnection connection;
        readonly CourtRepository repository;
        ProcedureResult result;
        Guid userId;

        public ProcedureCreator(IDbConnection connection, Guid debtorId)
        {
            this.connection = connection;
            repository = new CourtRepository(this.connection);
            this.result = new ProcedureResult();
            // The user lookup takes no transaction and runs once, at construction; a failure
            // surfaces here, wrapped in an exception about the user id.
            this.userId = this.GetUserId();
            this.result.B(debtorId);
            if (this.result.DebtorId() == Guid.Empty)
                this.result.B(this.GetNewDebtorId());
        }

        public ProcedureResult CreateProcedure(){
            IDbTransaction dbTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
            try
            {
                // The debtor must be inserted first: its id goes into the result, and
                // InsertProcedure then builds its details from the same result object.
                this.result.a(this.InsertDebtor(dbTransaction));
                this.result.A(this.InsertProcedure(dbTransaction, this.result));
                dbTransaction.Commit();
                return this.result;
            }
            catch (Exception x)
            {
                dbTransaction.Rollback();
                throw x;
            }
        }

        private Guid InsertDebtor(IDbTransaction transaction){
            try
            {
                // The debtor is a placeholder: blank strings, a fixed "no data" text, Guid.Empty
                // and 1 are set through the draft's short-named setters before the insert returns
                // its id.
                var o = new DebtorDraft();
                o.A("");
                o.B("");
                o.a("НЕТ ДАННЫХ");
                o.A(Guid.Empty);
                o.A(1);
                return this.repository.InsertIdentityRecord(transaction, o);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        private Guid InsertProcedure(IDbTransaction transaction, ProcedureResult procedure)
        {
            try
            {
                ProcedureDetails details = new ProcedureDetails(procedure.ManagerId(), procedure.DebtorId());
                details.C(this.userId);
                return this.repository.InsertProcedureRecord(transaction, details);
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось добавить регион", x);
            }
        }

        private Guid GetUserId(){
            try
            {
                return this.repository.GetSystemUserId();
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось получить новый идентификатор юзера", x);
            }
        }

        private Guid GetNewDebtorId(){
            try
            {
                return this.repository.GetDefaultRecordId();
            }
            catch (Exception x)
            {
                throw new Exception("Не удалось получить новый идентификатор должника", x);
            }
        }
    }

}
