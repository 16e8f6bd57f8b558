/*
 * Converts items of six known kinds into newly created records, each in its own session.
 * CollectionSource hands its factory, wrapped in a SessionAdapter, to CollectionProcessor together
 * with the items and their count. It overrides Resolve, which compares an item's GetErrorCount
 * Type with the known types. For a match, Resolve opens a session, asks the factory for the
 * matching record in that session, copies the item across and returns the record with a
 * StringTable message. SessionAdapter only stores and returns a catalog reference.
 */
using System;
using System.Collections;

using App.Adapters2;
using App.Commit;
using App.Core2;
using App.Formats2;
using App.Forms3;
using App.Import2;
using App.Resources;

using PersonalPropertyReports;

namespace App.Items
{
    public class CollectionSource : CollectionProcessor
    {
        /// <summary>
        /// Takes the count from the list itself.
        /// </summary>
        public CollectionSource(IEntityFactory factory, IList items)
            : this(factory, items, items.Count)
        {
        }
        /// <summary>
        /// Calls GetEntries twice, once for the items and once for their count.
        /// </summary>
        public CollectionSource(IEntityFactory factory, IEntityFactory source)
            : this(factory, source.GetEntries(), source.GetEntries().Count)
        {
        }
        public CollectionSource(IEntityFactory factory, IEnumerable items, int count)
            : base(new SessionAdapter(factory), items, count)
        {
        }
        /// <summary>
        /// Each known type gets its own session from the ContextProvider instance, which is cast to
        /// IItemProvider and to IEntityFactory and must therefore implement both. For an unknown
        /// type, result, session and message all stay null, and the caller receives that null
        /// result.
        /// </summary>
        protected override ITypeProvider Resolve(ITypeProvider item, out INode session, out string message)
        {
            ITypeProvider result = null;
            session = null;
            message = null;

            // Exact Type equality: a subclass matches only if it does not override GetErrorCount
            // with its own type.
            if (item.GetErrorCount() == typeof(CreditEntry))
            {
                CreditEntry credit = (CreditEntry)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                EntityHandle income = ((IEntityFactory)ContextProvider.GetInstance()).CreateIncomeRecord(session);
                credit.CopyTo(income);
                result = income;
                message = StringTable.doh();
            }
            else if (item.GetErrorCount() == typeof(DebitEntry))
            {
                DebitEntry debit = (DebitEntry)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                EntityHandle expense = ((IEntityFactory)ContextProvider.GetInstance()).CreateExpenseRecord(session);
                debit.CopyTo(expense);
                result = expense;
                message = StringTable.doH();
            }
            else if (item.GetErrorCount() == typeof(DetailedEntity))
            {
                DetailedEntity detailed = (DetailedEntity)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                IRecordFields report = ((IEntityFactory)ContextProvider.GetInstance()).CreateTransactionReport(session);
                detailed.CopyToDetailed(report);
                result = report;
                message = StringTable.doF();
            }
            else if (item.GetErrorCount() == typeof(BasicEntity))
            {
                BasicEntity basic = (BasicEntity)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                IMetricsRecord scheduleItem = ((IEntityFactory)ContextProvider.GetInstance()).CreateScheduleItem(session);
                basic.CopyToBasic(scheduleItem);
                result = scheduleItem;
                message = StringTable.dof();
            }
            else if (item.GetErrorCount() == typeof(MeasureEntity))
            {
                MeasureEntity measure = (MeasureEntity)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                ChangeEventArgs transactionList = ((IEntityFactory)ContextProvider.GetInstance()).CreateTransactionList(session);
                measure.CopyToMeasure(transactionList);
                result = transactionList;
                message = StringTable.eAy();
            }
            else if (item.GetErrorCount() == typeof(ItemRecord))
            {
                // ItemRecord passes the new category to its Accept method instead of using a
                // CopyTo method.
                ItemRecord record = (ItemRecord)item;
                session = ((IItemProvider)ContextProvider.GetInstance()).CreateSession();
                ITextRecord category = ((IEntityFactory)ContextProvider.GetInstance()).CreateCategory(session);
                record.Accept(category);
                result = category;
                message = StringTable.eAZ();
            }

            return result;
        }
    }
}

namespace App.Forms3
{
	/// <summary>
	/// Holds the catalog passed at construction; the Source overloads read or replace it.
	/// </summary>
	public class SessionAdapter : IAccessorSource
	{
		private IRegistryCatalog source;
		public ArrayList History;

		public IRegistryCatalog Source()
		{
			return source;
		}

		public void Source(IRegistryCatalog catalog)
		{
			source = catalog;
		}

		public SessionAdapter(IRegistryCatalog catalog)	: base()
		{
			source = catalog;
		}

		public void Source(RecoveryException error)
		{
		}

		public void Bind(INode node, RecoveryException error, IRecordMapper mapper)
		{
		}
	}
}
