/*
 * Processing step that pairs an external entity factory, used as the primary source, with a
 * private ItemRegistry created for each instance as the secondary source. Its Create methods all
 * forward to that registry. CreateSession returns an ItemSetBinder, which creates records through
 * Model(), the primary source.
 */
namespace App.Commit
{
	public class ItemSet : global::App.Processing.ProcessingStep, global::App.Adapters2.IEntityFactory, global::App.Core2.IItemProvider, global::App.Formats2.IRegistryCatalog, global::App.Import2.IListProvider, global::App.Import2.IRecordFactory
	{
		
		
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::App.Adapters2.IEntityFactory Model()
		{
			// Returns null if the primary source is not an IEntityFactory; ItemSetBinder needs a
			// non-null result.
			return this.PrimarySource as global::App.Adapters2.IEntityFactory;
		}

		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::App.Commit.ItemRegistry Registry()
		{
			return this.SecondarySource as global::App.Commit.ItemRegistry;
		}

		/// <summary>
		/// The factory is cast explicitly to IRegistryCatalog, so a factory without that interface
		/// throws InvalidCastException during construction.
		/// </summary>
		public			ItemSet(global::App.Adapters2.IEntityFactory factory) : 
				base((global::App.Formats2.IRegistryCatalog)(factory), (global::App.Formats2.IRegistryCatalog)(new global::App.Commit.ItemRegistry()))
		{
		}
		
		public			ItemSet(global::App.Adapters2.IEntityFactory factory, global::App.Import2.ISelectionHandler handler) : 
				base((global::App.Formats2.IRegistryCatalog)(factory), (global::App.Formats2.IRegistryCatalog)(new global::App.Commit.ItemRegistry()), handler)
		{
		}
		
		public override global::App.Core2.INode CreateSession()
		{
			return new global::App.Adapters2.ItemSetBinder(this);
		}
		
		public global::App.Adapters2.EntityHandle CreateIncomeRecord(global::App.Core2.INode node)
		{
			// Forwards to the registry, not to Model(), so records made here land in this set's
			// own items list.
			return this.Registry().CreateIncomeRecord(node);
		}
		
		public global::App.Adapters2.EntityHandle CreateExpenseRecord(global::App.Core2.INode node)
		{
			return this.Registry().CreateExpenseRecord(node);
		}
		
		public global::App.Commit.IRecordFields CreateTransactionReport(global::App.Core2.INode node)
		{
			return this.Registry().CreateTransactionReport(node);
		}
		
		public global::App.Commit.IMetricsRecord CreateScheduleItem(global::App.Core2.INode node)
		{
			return this.Registry().CreateScheduleItem(node);
		}
		
		public global::App.Commit.ChangeEventArgs CreateTransactionList(global::App.Core2.INode node)
		{
			return this.Registry().CreateTransactionList(node);
		}
		
		public global::App.Commit.ITextRecord CreateCategory(global::App.Core2.INode node)
		{
			return this.Registry().CreateCategory(node);
		}
	}
}
