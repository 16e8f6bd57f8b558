/*
 * Repository for worker rows that also serves as a contact link source. It reads workers by id or
 * by linked contact, and rewrites contact references inside a caller's transaction.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SELRERA.BLL.Utilities;
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;

namespace SELRERA.BLL.Repositories
{
    public class WorkerRepo : Repository<WorkerDbModel>, IContactLink
    {
        /// <summary>
        /// Caps how many workers GetLinked returns for one contact.
        /// </summary>
        private const int MAX_LINKED = 50;

        public WorkerRepo(IDbConnection connection) : base(connection)
        {
        }

        public override WorkerDbModel GetById(Guid id)
        {
            return DbCommands.Select<WorkerDbModel>(_conn, t => t.WorkerId == id, limit: 1).FirstOrDefault();
        }

        public IEnumerable GetLinked(Guid contactId)
        {
            foreach (var linked in DbCommands.Select<WorkerDbModel>(_conn, t => t.ContactId == contactId, MAX_LINKED))
                yield return linked;
        }

        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            var condition = ExpressionBuilder
                .GetEqualOrExpression<WorkerDbModel>((w => w.ContactId), removableGuids);

            // Runs on the caller's transaction, so the change commits or rolls back together with
            // the caller's other work.
            DbCommands.Update<WorkerDbModel>(_conn, condition, t => t.ContactId == contactId, transaction);
        }
    }
}
