/*
 * Reads creditor-registry rows by their own id and, as an IContactLink, lists rows tied to a
 * contact and relinks rows from other contacts inside a caller's transaction.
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
    public class CreditorRegistryRepo : Repository<CreditorRegistryDbModel>, IContactLink
    {
        /// <summary>
        /// Upper bound on rows GetLinked returns for one contact.
        /// </summary>
        const int MAX_LINKED = 50;
        public CreditorRegistryRepo(IDbConnection connection) : base(connection)
        {
        }
        public override CreditorRegistryDbModel GetById(Guid id)
        {
            return _conn.Select<CreditorRegistryDbModel>(t => t.CreditorRegistryId == id, 1).FirstOrDefault();
        }
        /// <summary>
        /// Deferred query: nothing is read until enumeration, and items come back untyped, so
        /// callers cast them to CreditorRegistryDbModel.
        /// </summary>
        public IEnumerable GetLinked(Guid contactId)
        {
            foreach (var t in _conn.Select<CreditorRegistryDbModel>(t => t.ContactId == contactId, MAX_LINKED))
            {
                yield return t;
            }
        }

        /// <summary>
        /// Builds a ContactId predicate from removableGuids and hands it with a ContactId ==
        /// contactId expression to Update on the caller's transaction, leaving commit or rollback
        /// to the caller.
        /// </summary>
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            var expression = ExpressionBuilder.GetEqualOrExpression<CreditorRegistryDbModel>(cr => cr.ContactId, removableGuids);
            _conn.Update(expression, cr => cr.ContactId == contactId, transaction);
        }
    }
}
