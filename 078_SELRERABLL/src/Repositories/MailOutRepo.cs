/*
 * Reads outgoing mail records and moves their ContactId from removed contacts onto a kept contact,
 * using the same column and transaction handling as the incoming-mail records.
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
    public class MailOutRepo : Repository<MailOutDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;

        /// <inheritdoc />
        public MailOutRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override MailOutDbModel GetById(Guid id)
        {
            return _conn.Select<MailOutDbModel>(t => t.MailId == id, 1)
                .FirstOrDefault();
        }

        /// <summary>
        /// The select runs lazily on the first MoveNext, so a caller that never enumerates issues
        /// no query. Results stop at 50 rows.
        /// </summary>
        public IEnumerable GetLinked(Guid contactId)
        {
            var items = _conn.Select<MailOutDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        /// <summary>Обновляет ссылки на адрес для записей БД</summary>
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<MailOutDbModel>(
                w => w.ContactId, removableGuids);

            // Only ContactId is rewritten, within the caller's transaction. A sequence that is not
            // an array reaches the expression builder unmaterialized.
            _conn.Update(whereEqualOr
                , t => t.ContactId == contactId
                , transaction);
        }
    }
}
