/*
 * Loads debtor rows by id, by a batch of ids, or by the contact stored in IfnsId, and repoints
 * debtors from removed contacts to a kept one. Debtors reference contacts through two columns,
 * IfnsId and AccountContactId. UpdateContactLinks rewrites both columns within the caller's
 * transaction, while GetLinked looks only at IfnsId.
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
    public class DebtorRepo : Repository<DebtorDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;
        
        /// <inheritdoc />
        public DebtorRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override DebtorDbModel GetById(Guid id)
        {
            return _conn.Select<DebtorDbModel>(t => t.DebtorId == id, 1)
                .FirstOrDefault();
        }

        /// <inheritdoc />
        public IEnumerable GetLinked(Guid contactId)
        {
            // The query is deferred until enumeration and capped at MAX_LINKED (50) rows. Debtors
            // linked only through AccountContactId are not returned.
            var items = _conn.Select<DebtorDbModel>(
                t => t.IfnsId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        public IEnumerable<DebtorDbModel> GetDebtorsByGuids(IEnumerable<Guid> ids)
        {
            var guidsArr = ids as Guid[] ?? ids.ToArray();
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<DebtorDbModel>(
                dm => dm.DebtorId, guidsArr);

            // Unlike GetLinked, no row limit is passed here, so every matching debtor is loaded.
            return _conn.Select(whereEqualOr);
        }

        /// <inheritdoc />
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {

            var deleteArray = removableGuids as Guid[] ?? removableGuids.ToArray();

            // Despite its name, expr_ifnsId filters on AccountContactId, and expr_bankId below
            // filters on IfnsId. Each filter is paired with an update of that same column.
            var expr_ifnsId = ExpressionBuilder.GetEqualOrExpression<DebtorDbModel>(
                dm => dm.AccountContactId, deleteArray);
            
            var expr_bankId = ExpressionBuilder.GetEqualOrExpression<DebtorDbModel>(
                dm => dm.IfnsId, deleteArray);

            //Устанавливаем связи на нового кредитодателя
            //а со старым разрываем        
            _conn.Update(expr_bankId
                , dm => dm.IfnsId == contactId
                , transaction);

            _conn.Update(expr_ifnsId
                , dm => dm.AccountContactId == contactId
                , transaction);
        }
    }
}
