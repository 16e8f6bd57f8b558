/*
 * In-memory store of records. Each Create method builds one concrete item type, appends it to the
 * items list and returns it, ignoring the node argument. Items and GetEntries expose that same
 * list: ItemBase.Unbind removes entries from it and ClearItems empties it. CreateSession hands out
 * a RegistryCursor whose Run calls the virtual Reset, so a subclass decides what a run does.
 */
namespace App.Commit
{
	public class ItemRegistry : global::App.Adapters2.IEntityFactory, global::App.Core2.IItemProvider, global::App.Formats2.IRegistryCatalog, global::App.Import2.IListProvider, global::App.Import2.IRecordFactory
	{
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public virtual global::App.CreditorDemands.IClock GetContext()
		{
			// Returns a new time source on every call; no instance is shared between callers.
			return new global::App.Views3.SystemTimeSource();
		}

		public virtual void Reset()
		{
		}
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::System.Collections.IList GetCodes()
		{
			// This list is separate from items, and ClearItems does not touch records added here.
			return codes;
		}
		
		public void Apply(global::App.Import2.ReportRow row)
		{
		}
		
		public virtual void Store(global::App.Import2.ITypeProvider record)
		{
		}
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::System.Collections.IList GetProcessedCount()
		{
			return null;
		}
		
		public global::App.Import2.IDisplayTextProvider Create(global::App.Import2.ITypeProvider record, string first, string second)
		{
			return null;
		}
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::System.Collections.IList Items()
		{
			return items;
		}
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		public global::System.Collections.IList GetEntries()
		{
			// Returns the same list object as Items(), so a removal through either one is seen by
			// both.
			return this.Items();
		}
		public global::App.Core2.INode CreateSession()
		{
			return new ItemRegistry.RegistryCursor(this);
		}
		
		public global::App.Adapters2.EntityHandle CreateIncomeRecord(global::App.Core2.INode node)
		{
			global::App.Items.CreditEntry entry = new global::App.Items.CreditEntry();
			// The entry is added before the caller fills in any field, so for a while the list
			// holds a record with default values.
			this.Items().Add(entry);
			return entry;
		}
		
		public global::App.Adapters2.EntityHandle CreateExpenseRecord(global::App.Core2.INode node)
		{
			global::App.Items.DebitEntry entry = new global::App.Items.DebitEntry();
			this.Items().Add(entry);
			return entry;
		}
		
		public global::App.Commit.IRecordFields CreateTransactionReport(global::App.Core2.INode node)
		{
			global::App.Items.DetailedEntity entry = new global::App.Items.DetailedEntity();
			this.Items().Add(entry);
			return entry;
		}
		
		public global::App.Commit.IMetricsRecord CreateScheduleItem(global::App.Core2.INode node)
		{
			global::App.Items.BasicEntity entry = new global::App.Items.BasicEntity();
			this.Items().Add(entry);
			return entry;
		}
		
		public global::App.Commit.ChangeEventArgs CreateTransactionList(global::App.Core2.INode node)
		{
			global::App.Items.MeasureEntity entry = new global::App.Items.MeasureEntity();
			this.Items().Add(entry);
			return entry;
		}
		
		public global::App.Commit.ITextRecord CreateCategory(global::App.Core2.INode node)
		{
			global::App.Items.ItemRecord entry = new global::App.Items.ItemRecord();
			this.Items().Add(entry);
			return entry;
		}
		
		public static global::App.Forms3.IEditableRecord Normalize(global::App.Core2.IItemProvider provider, global::App.Forms3.IEditableRecord record)
		{
			return null;
		}
		public global::App.Import2.ITypeProvider Find(global::App.Import2.ITypeProvider record)
		{
			return ItemRegistry.Normalize(this, record as global::App.Forms3.IEditableRecord);
		}
		
		public void ClearItems()
		{
			// Empties only items; the codes list keeps its contents.
			items.Clear();
		}
		System.Collections.ArrayList reserved = new System.Collections.ArrayList();
		System.Collections.ArrayList items = new System.Collections.ArrayList();
		System.Collections.IList codes = new System.Collections.ArrayList();
		
		
		/// <summary>
		/// Node bound to one registry; that reference is its only state.
		/// </summary>
		private class	RegistryCursor	:	global::App.Core2.INode
		{
			private	global::App.Commit.ItemRegistry	registry;
			public	RegistryCursor(global::App.Commit.ItemRegistry owner)
			{
				registry	=	owner;
			}
			
			public void Run()
			{
				// Reset is empty in this class, so Run has an effect only when the registry is a
				// subclass that overrides it.
				registry.Reset();
			}
			
			public void Reset()
			{
			}
			[global::System.Runtime.CompilerServices.SpecialNameAttribute]
			public global::System.Collections.IEnumerable GetChildren()
			{
				return null;
			}
			
			public global::App.Core2.INode Copy()
			{
				// The copy shares the same registry instead of getting a new one.
				return new ItemRegistry.RegistryCursor(registry);
			}
		}
	}
}
