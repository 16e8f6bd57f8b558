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
    /// <summary>
    /// Link table between debtors and contacts; a merge must keep each debtor linked to the
    /// surviving contact.
    /// </summary>
    public class DebtorContactsRepo : Repository<DebtorContactsDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;

        public DebtorContactsRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override DebtorContactsDbModel GetById(Guid id)
        {
            // Looks up by DebtorId, so for a debtor with several contact links this returns just
            // one of them.
            return _conn.Select<DebtorContactsDbModel>(t => t.DebtorId == id, 1)
                .FirstOrDefault();
        }

        /// <inheritdoc />
        public IEnumerable GetLinked(Guid contactId)
        {
            // Capped at MAX_LINKED (50) rows and deferred until enumeration.
            var items = _conn.Select<DebtorContactsDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;
        }

        /// <summary>
        /// Гарантированно обновляет ссылки на должников
        /// </summary>
        /// <param name="contactId">Id обрабатываемого контакта</param>
        /// <param name="removableGuids">Массив id должников, подлежащих "разбиндингу"</param>
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            // Array form is used for the delete filter built below.
            var deleteArray = removableGuids as Guid[] ?? removableGuids.ToArray();

            // Filter for every link row pointing at a contact being merged away; used for the
            // final delete.
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<DebtorContactsDbModel>(
                w => w.ContactId, deleteArray);
            //Вычисленные непривязанные должники
            var uniqArrayDebtorGuid = GetNotLinkedDebtorIds(contactId, removableGuids.ToArray(), transaction);
            //Добавляем к ним новую привязку
            if (uniqArrayDebtorGuid != null && uniqArrayDebtorGuid.Length > 0)
            {
                // One new link per debtor that was tied to an old contact but not yet to the
                // surviving one, so no debtor loses its contact and no duplicate link is made.
                var dbmodels = uniqArrayDebtorGuid.Select(t =>
                    new DebtorContactsDbModel
                    {
                        ContactId = contactId,
                        DebtorId = t
                    }).ToArray();

                // Inserts happen before the delete so that, within the transaction, a debtor is
                // never left without the new link once the old rows go.
                base.Create(dbmodels, transaction);
            }

            //Завершаем запросом на удаление
            base.DeleteByParams(whereEqualOr, transaction);
        }

        /// <summary>
        /// Получает guids должников, которые можно отвязать без последствий
        /// </summary>
        /// <param name="contactId">Id обрабатываемого контакта</param>
        /// <param name="removableGuids">Массив id должников, подлежащих "разбиндингу"</param>
        /// <param name="transaction">Транзакция для регистрации</param>
        private Guid[] GetNotLinkedDebtorIds(Guid contactId, Guid[] removableGuids, IDbTransaction transaction = null)
        {
            // Any failure is logged and rethrown as a generic exception, which aborts the merge
            // and lets the caller roll back the transaction.
            try
            {
                var debtorBindExpr = ExpressionBuilder.GetEqualOrExpression<DebtorContactsDbModel>(
                        dc => dc.ContactId, removableGuids);

                // Reads every link row of the contacts being removed, so each debtor gets relinked.
                var bindedDebtors = _conn.Select(debtorBindExpr, int.MaxValue, transaction);

                //Если должники были привязаны к отвязываемым контактам
                //Получим их список
                if (bindedDebtors.Any())
                {
                    // Debtor ids may repeat if a debtor was linked to several old contacts;
                    // duplicates are removed below.
                    var availableDebtors = bindedDebtors.Select(t => t.DebtorId).ToArray();
                    var debtorMoreExpr = ExpressionBuilder.GetEqualOrExpression<DebtorContactsDbModel>(
                        // ReSharper disable once PossibleNullReferenceException
                        dc => dc.DebtorId, availableDebtors);

                    // Combined with the debtor filter to find debtors already linked to the
                    // surviving contact.
                    Expression<Func<DebtorContactsDbModel, bool>> mAndExpression =
                        dc => dc.ContactId == contactId;

                    var mergedParams = Expression.And(mAndExpression.Body, debtorMoreExpr.Body);
                    var moreExpression = Expression.Lambda<Func<DebtorContactsDbModel, bool>>(mergedParams,
                        Expression.Parameter(typeof(DebtorContactsDbModel)));

                    // Example: old links for debtors A, B and A, existing link for B with the
                    // surviving contact; this returns B, leaving A to be relinked.
                    var mainDebtors = _conn.Select(moreExpression, int.MaxValue, transaction);


                    //Исправленный список должников, которые нам доступны для удаления
                    var fixedDebtors = availableDebtors.Where(t => mainDebtors.All(r => r.DebtorId != t));

                    // Result of the example above: A, A, which Distinct reduces to a single A.
                    var uniqArray = fixedDebtors as Guid[] ?? fixedDebtors.ToArray();
                    if (uniqArray.Any())
                    {
                        return uniqArray.Distinct().ToArray();
                    }
                }
            }
            catch (Exception ex)
            {
                DbServiceManager.Log.Error(ex);
                throw new Exception("Ошибка получения связанных должников");
            }

            // Null means there is nothing to relink; the caller checks for it before inserting.
            return null;
        }
    }
}
