/*
 * Turns each source record into a new record of the same kind inside the owning ItemSet's model.
 * Process picks a branch by testing the type tag from GetErrorCount for exact equality, so a
 * record is built only for the six listed types, and any other source is skipped. Every branch
 * runs the same steps in the same order: create through Model(), copy fields from the source,
 * Store in the model's catalog, pass to ProcessingRunner.A, then add to the step's codes list.
 */
namespace App.Adapters2
{
	internal class	ItemSetBinder : global::App.Formats2.ProcessingRunner
	{
		
		
		[global::System.Runtime.CompilerServices.SpecialNameAttribute]
		protected global::App.Commit.ItemSet Owner()
		{
			// Returns null when the inherited step is not an ItemSet. Every branch of Process
			// calls Model() on the result, so the step must be one.
			return this.step as global::App.Commit.ItemSet;
		}
		
		
		
		public			ItemSetBinder(global::App.Commit.ItemSet itemSet) : 
				base(itemSet)
		{
		}
		
		protected override void Process(global::App.Import2.ITypeProvider source, ref global::App.Core2.INode node)
		{
			if(source.GetErrorCount() == typeof(global::App.Items.CreditEntry))
			{
				global::App.Adapters2.EntityHandle	income = this.Owner().Model().CreateIncomeRecord(node);
				(source as global::App.Items.CreditEntry).CopyTo(income);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(income);
				global::App.Formats2.ProcessingRunner.A(income as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				// Credit amounts end up non-negative: a copied amount of -40.25 is set to 40.25.
				// This happens after Store and A have already received the record.
				income.SetAmount(System.Math.Abs(income.GetAmount()));
				this.step.GetCodes().Add(income);
				return;
			}
			if(source.GetErrorCount() == typeof(global::App.Items.DebitEntry))
			{
				global::App.Adapters2.EntityHandle	expense = this.Owner().Model().CreateExpenseRecord(node);
				(source as global::App.Items.DebitEntry).CopyTo(expense);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(expense);
				global::App.Formats2.ProcessingRunner.A(expense as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				// Applies the same sign change as for credits, so an expense copied as -12 is set
				// to 12.
				expense.SetAmount(System.Math.Abs(expense.GetAmount()));
				this.step.GetCodes().Add(expense);
				return;
			}
			if(source.GetErrorCount() == typeof(global::App.Items.DetailedEntity))
			{
				global::App.Commit.IRecordFields	report = this.Owner().Model().CreateTransactionReport(node);
				(source as global::App.Items.DetailedEntity).A(report);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(report);
				global::App.Formats2.ProcessingRunner.A(report as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				this.step.GetCodes().Add(report);
				return;
			}
			if(source.GetErrorCount() == typeof(global::App.Items.BasicEntity))
			{
				global::App.Commit.IMetricsRecord	schedule = this.Owner().Model().CreateScheduleItem(node);
				(source as global::App.Items.BasicEntity).CopyToBasic(schedule);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(schedule);
				global::App.Formats2.ProcessingRunner.A(schedule as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				this.step.GetCodes().Add(schedule);
				return;
			}
			if(source.GetErrorCount() == typeof(global::App.Items.MeasureEntity))
			{
				global::App.Commit.ChangeEventArgs	list = this.Owner().Model().CreateTransactionList(node);
				(source as global::App.Items.MeasureEntity).CopyToMeasure(list);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(list);
				global::App.Formats2.ProcessingRunner.A(list as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				this.step.GetCodes().Add(list);
				return;
			}
			if(source.GetErrorCount() == typeof(global::App.Items.ItemRecord))
			{
				global::App.Commit.ITextRecord	category = this.Owner().Model().CreateCategory(node);
				(source as global::App.Items.ItemRecord).Accept(category);
				((global::App.Formats2.IRegistryCatalog)(this.Owner().Model())).Store(category);
				global::App.Formats2.ProcessingRunner.A(category as global::App.Import2.IListProvider, (global::App.Formats2.IRegistryCatalog)(this.Owner().Model()));
				this.step.GetCodes().Add(category);
				return;
			}
		}
		
		public override void Reset()
		{
			// Empties the item list of the registry that the ItemSet created for itself.
			this.Owner().Registry().ClearItems();
		}
	}
}
