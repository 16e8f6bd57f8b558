/*
 * Extends the person mapping to workers, whose data is stored in a Worker row joined to its
 * Contact row by contact_id. The constructor sets the join used for reads and appends worker hooks
 * for insert, update, delete and read after the person hooks from PersonDAO. It also sets the
 * inherited create, update and delete error texts. Lookups go by W.worker_id. Insert and update
 * share AddWorkerParams, and ReadWorkerData fills the worker columns on top of what ReadPersonData
 * reads.
 */
using GARTARO.Data.CS.DebtorWorkers.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace GARTARO.Data.CS.DebtorWorkers.DAO
{
    public class WorkerDAO<T> : PersonDAO<T> where T : Worker, new()
    {
        public WorkerDAO(IDbConnection dbConnection): base(dbConnection)
        {
            // The aliases C and W defined here are what the filter in GetById refers to.
            this.joinExpr = "Contact as C INNER JOIN Worker as W ON C.contact_id = W.contact_id";
            this.InsertMethods.Add(new Action<T, IDbCommand>(InsertWorker));
            this.UpdateMethods.Add(new Action<T, IDbCommand>(UpdateWorker));
            this.DeleteMethods.Add(new Action<Guid, IDbCommand>(DeleteWorker));
            this.ReadMethods.Add(new Action<T, IDataReader>(ReadWorkerData));

            createError = "Ошибка при создании работника";
            updateError = "Ошибка при изменении работника";
            deleteError = "Ошибка при удалении работника";
        }

        public override T GetById(Guid workerId)
        {
            Dictionary<string, object> param = new Dictionary<string, object>();
            param.Add("@worker_id", workerId);
            // With 1 passed to GetWhere and FirstOrDefault applied, an id with no matching worker
            // yields null.
            return GetWhere("W.worker_id = @worker_id", param, 1).FirstOrDefault();
        }

        #region MethodInserters

        protected void InsertWorker(T worker, IDbCommand cmd)
        {
            string sql = "INSERT INTO Worker ([position], date_notification, order_date, order_number, deptor_id, is_member_assembly, snils, contact_id, worker_id) "
            + "VALUES (@position, @date_notification, @order_date, @order_number, @deptor_id, @is_member_assembly, @snils, @contact_id, @worker_id)";

            // A worker without an id gets one here, before AddWorkerParams binds @worker_id, and
            // the new value stays on the object.
            worker.WorkerId = worker.WorkerId == Guid.Empty ? Guid.NewGuid() : worker.WorkerId;
            // Square-bracket identifier quoting is not valid in PostgreSQL, so the brackets are
            // dropped on Npgsql connections.
            if(Common.IsNpgsqlConnection(_conn)) sql =  sql.Replace("[position]", "position");

            cmd.CommandText = sql;

            AddWorkerParams(worker, cmd);
        }
        #endregion

        #region MethodUpdates
        protected void UpdateWorker(T worker, IDbCommand cmd)
        {
            string sql = "UPDATE Worker SET [position]=@position, date_notification=@date_notification, order_date=@order_date, order_number=@order_number, "
            + "deptor_id=@deptor_id, is_member_assembly=@is_member_assembly, snils=@snils, contact_id = @contact_id WHERE worker_id=@worker_id";

            worker.WorkerId = worker.WorkerId == Guid.Empty ? Guid.NewGuid() : worker.WorkerId;

            if (Common.IsNpgsqlConnection(_conn)) sql = sql.Replace("[position]", "position");

            cmd.CommandText = sql;

            AddWorkerParams(worker, cmd);
        }
        #endregion

        private void AddWorkerParams(T worker, IDbCommand cmd)
        {
            new IDbDataParameter[]
            {
                CreateParameter(cmd, "@position", DbType.String, NullToEmpty(worker.Position)),
                CreateParameter(cmd, "@date_notification", DbType.DateTime, worker.DateOfNotificate == null || worker.DateOfNotificate == DateTime.MinValue? (object)DBNull.Value : (object)worker.DateOfNotificate),
                CreateParameter(cmd, "@order_date", DbType.DateTime, worker.DateOfOrder == null || worker.DateOfOrder == DateTime.MinValue ? (object)DBNull.Value : (object)worker.DateOfOrder),
                CreateParameter(cmd, "@order_number", DbType.String, NullToEmpty(worker.OrderNumber)),
                CreateParameter(cmd, "@deptor_id", DbType.Guid, worker.DebtorId),
                CreateParameter(cmd, "@is_member_assembly", DbType.Boolean, worker.IsMemberAssembly),
                CreateParameter(cmd, "@snils", DbType.String, NullToEmpty(worker.SNILS)),
                CreateParameter(cmd, "@contact_id", DbType.Guid, worker.ContactId),
                CreateParameter(cmd, "@worker_id", DbType.Guid, worker.WorkerId)
            }.ToList().ForEach(t => cmd.Parameters.Add(t));
        }

        protected void DeleteWorker(Guid worker_id, IDbCommand cmd)
        {
            // Removes only the Worker row; no statement here touches Contact.
            string sql = "DELETE FROM Worker WHERE worker_id=@worker_id";

            cmd.CommandText = sql;
            cmd.Parameters.Add(CreateParameter(cmd, "@worker_id", DbType.Guid, worker_id));

        }

        #region MehodReaders
        protected void ReadWorkerData(T worker, IDataReader reader)
        {
            try
            {
                worker.WorkerId = (Guid)GetByColumn("worker_id", reader);
                worker.Position = GetByColumn("position", reader) as string;
                object dateOfNoticate = GetByColumn("date_notification", reader);
                // A null from GetByColumn becomes MinValue so the cast to DateTime does not throw.
                // The nullable property then holds MinValue, not null.
                dateOfNoticate = dateOfNoticate ?? DateTime.MinValue;

                worker.DateOfNotificate = (DateTime)dateOfNoticate;

                object dateOfOrder = GetByColumn("order_date", reader);
                dateOfOrder = dateOfOrder ?? DateTime.MinValue;

                worker.DateOfOrder = (DateTime)dateOfOrder;
                worker.OrderNumber = GetByColumn("order_number", reader) as string;
                // worker_id, deptor_id and is_member_assembly are cast directly, so a null in any
                // of them throws at the cast.
                worker.DebtorId = (Guid)GetByColumn("deptor_id", reader);
                worker.IsMemberAssembly = (bool)GetByColumn("is_member_assembly", reader);
                worker.SNILS = GetByColumn("snils", reader) as string;
            }
            catch
            {
            }
        }
        #endregion
    }
}
