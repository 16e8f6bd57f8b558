/*
 * Reads debtor-account rows through the shared _conn and moves their contact references onto a
 * kept contact. GetById and GetLinked both query with a row limit. UpdateContactLinks rewrites
 * ContactId inside the caller's transaction.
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
using System.Linq.Expressions;

namespace SELRERA.BLL.Repositories
{
    /// <inheritdoc />
    public class DebtorAccountRepo : Repository<DebtorAccountDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;

        /// <inheritdoc />
        public DebtorAccountRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override DebtorAccountDbModel GetById(Guid id)
        {
            return _conn.Select<DebtorAccountDbModel>(t => t.DebtorAccountId == id, 1)
                .FirstOrDefault();
        }

        /// <summary>
        /// This is an iterator, so the query runs only once the caller starts enumerating. At most
        /// MAX_LINKED (50) rows come back, so a contact with 70 accounts yields only 50.
        /// </summary>
        public IEnumerable GetLinked(Guid contactId)
        {
            var items = _conn.Select<DebtorAccountDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        /// <summary>Обновляет ссылки на адрес для записей БД</summary>
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            // The sequence is reused when it is already an array and materialized once otherwise.
            // A null argument throws here.
            var deleteArray = removableGuids as Guid[] ?? removableGuids.ToArray();
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<DebtorAccountDbModel>(
                dma => dma.ContactId, deleteArray);

            _conn.Update(whereEqualOr
                , t => t.ContactId == contactId
                , transaction);
        }
    }
}
