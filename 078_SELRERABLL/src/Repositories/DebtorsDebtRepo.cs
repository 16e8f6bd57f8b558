/*
 * Reads debtors' debt rows and moves their ContactId from removed contacts to a kept one. Lookups
 * go through _conn with a row cap. The relinking update runs inside the transaction the caller
 * supplies, so it commits or rolls back together with the caller's other changes.
 */
using SELRERA.BLL.Utilities;
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace SELRERA.BLL.Repositories
{
    /// <inheritdoc />
    public class DebtorsDebtRepo : Repository<DebtorsDebtDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;

        /// <inheritdoc />
        public DebtorsDebtRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override DebtorsDebtDbModel GetById(Guid id)
        {
            return _conn.Select<DebtorsDebtDbModel>(t => t.DebtorDebtId == id, 1)
                .FirstOrDefault();
        }

        /// <inheritdoc />
        public IEnumerable GetLinked(Guid contactId)
        {
            // The query is deferred until enumeration and capped at 50 rows per call by
            // MAX_LINKED.
            var items = _conn.Select<DebtorsDebtDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        /// <inheritdoc />
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            var deleteArray = removableGuids as Guid[] ?? removableGuids.ToArray();
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<DebtorsDebtDbModel>(
                w => w.ContactId, deleteArray);

            // Rows whose ContactId matches any removable id get contactId instead. Rows already
            // pointing at other contacts are left untouched.
            _conn.Update(whereEqualOr
                , t => t.ContactId == contactId
                , transaction);
        }
    }
}
