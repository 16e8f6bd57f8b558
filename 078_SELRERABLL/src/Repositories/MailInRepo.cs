/*
 * Reads incoming mail records and repoints their ContactId from removed contacts to a kept
 * contact. Both queries go through the shared _conn, and the update joins the caller's
 * transaction.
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
    public class MailInRepo : Repository<MailInDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;
        public MailInRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override MailInDbModel GetById(Guid id)
        {
            // The limit of 1 combined with FirstOrDefault returns the default value when no mail
            // has this MailId.
            return _conn.Select<MailInDbModel>(t => t.MailId == id, 1)
                .FirstOrDefault();
        }

        /// <summary>
        /// Because this is an iterator body, nothing is queried until enumeration, and at most
        /// MAX_LINKED (50) mails come back.
        /// </summary>
        public IEnumerable GetLinked(Guid contactId)
        {
            var items = _conn.Select<MailInDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        /// <summary>Обновляет ссылки на адрес для записей БД</summary>
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            // removableGuids is passed on as it is, without the array copy the other repositories
            // make first.
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<MailInDbModel>(
                w => w.ContactId, removableGuids);

            _conn.Update(whereEqualOr
                , t => t.ContactId == contactId
                , transaction);
        }
    }
}
