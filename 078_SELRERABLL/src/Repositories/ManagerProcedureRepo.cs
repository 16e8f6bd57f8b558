/*
 * Handles procedure records that point at contacts through five columns: ContactId, DeclarantId,
 * RosreestrId, NewspaperContactId and OwnerContactId. GetLinked scans each column in turn.
 * UpdateContactLinks builds one filter per column from the same removable ids and rewrites each
 * column separately inside the caller's transaction. The two methods must cover the same columns,
 * otherwise references are either unseen or left on the removed contact.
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
    public class ManagerProcedureRepo : Repository<ManagerProcedureDbModel>, IContactLink
    {
        ///<summary>Максимальное количество связанных записей, получаемых одним запросом</summary>
        private const int MAX_LINKED = 50;

        /// <inheritdoc />
        public ManagerProcedureRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override ManagerProcedureDbModel GetById(Guid id)
        {
            return _conn.Select<ManagerProcedureDbModel>(t => t.ManProcId == id, 1)
                .FirstOrDefault();
        }

        /// <inheritdoc />
        public IEnumerable<ManagerProcedureDbModel> GetProceduresByGuids(IEnumerable<Guid> ids)
        {
            var guidsArr = ids as Guid[] ?? ids.ToArray();
            var whereEqualOr = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                t => t.ManProcId, guidsArr);

            // No row cap is passed, so all procedures with the given ids are loaded.
            return _conn.Select(whereEqualOr);
        }

        ///<inheritdoc />
        public void UpdateContactLinks(Guid contactId, IEnumerable<Guid> removableGuids, IDbTransaction transaction)
        {
            // The ids are materialized once because the same set feeds five separate filters
            // below.
            Guid[] delArray = removableGuids as Guid[] ?? removableGuids.ToArray();

            // Each column needs its own filter and update. A procedure whose DeclarantId and
            // OwnerContactId both name removed contacts is fully relinked only after both updates
            // run, and each update changes just its own column.
            var contactG = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                cr => cr.ContactId, delArray);
            var declarG = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                cr => cr.DeclarantId, delArray);
            var rosreentrG = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                cr => cr.RosreestrId, delArray);
            var newvspR = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                cr => cr.NewspaperContactId, delArray);
            var ownerR = ExpressionBuilder.GetEqualOrExpression<ManagerProcedureDbModel>(
                cr => cr.OwnerContactId, delArray);
            
            //Устанавливаем связи на нового кредитодателя
            //а со старым разрываем        
            _conn.Update(contactG, 
                mpc => mpc.ContactId == contactId
            , transaction);
            _conn.Update(declarG, 
                mpc => mpc.DeclarantId == contactId
                , transaction);
            _conn.Update(rosreentrG, 
                mpc => mpc.RosreestrId == contactId
                , transaction);
            _conn.Update(newvspR, 
                mpc => mpc.NewspaperContactId == contactId
                , transaction);
            _conn.Update(ownerR, 
                mpc => mpc.OwnerContactId == contactId
                , transaction);
            
        }

        /// <summary>
        /// This iterator runs five queries in sequence as the caller enumerates, each capped at
        /// MAX_LINKED, giving up to 5 × 50 = 250 items. A procedure linking the contact in two
        /// roles is yielded twice, and stopping enumeration early skips the later queries.
        /// </summary>
        public IEnumerable GetLinked(Guid contactId)
        {
            var items = _conn.Select<ManagerProcedureDbModel>(
                t => t.ContactId == contactId
                , MAX_LINKED);

            foreach (var item in items)
                yield return item;

            // items is reused for each column in turn. Results therefore come back in this order:
            // ContactId, RosreestrId, DeclarantId, NewspaperContactId, OwnerContactId.
            items = _conn.Select<ManagerProcedureDbModel>(
                t => t.RosreestrId == contactId
                , MAX_LINKED);
            foreach (var item in items)
                yield return item;

            items = _conn.Select<ManagerProcedureDbModel>(
                t => t.DeclarantId == contactId
                , MAX_LINKED);
            foreach (var item in items)
                yield return item;

            items = _conn.Select<ManagerProcedureDbModel>(
                t => t.NewspaperContactId == contactId
                , MAX_LINKED);
            foreach (var item in items)
                yield return item;

            items = _conn.Select<ManagerProcedureDbModel>(
                t => t.OwnerContactId == contactId
                , MAX_LINKED);
            foreach (var item in items)
                yield return item;

        }
        
    }
}
