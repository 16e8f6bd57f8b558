/*
 * In-memory home that keeps created economic objects in an ArrayList. Each Add method constructs
 * the concrete object, appends it to Objects and returns it, and the transaction argument is not
 * used. Its transactions only call the virtual OnCommit on Commit, and Rollback does nothing.
 * Custom fields, duplicate search and row preview are stubs that return null or do nothing.
 * Smart.Home uses an instance as its staging buffer.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Objects.Massa;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Data;
using OBVEVO.Common.CS.UI;

namespace GALRIRIX.Economic.Objects.Mock
{
	/// <summary>
	/// Описание домашнего объекта
	/// </summary>
	public class Home :IEOHome
	{
		/// <summary>
		/// A new SimpleTimeProvider is created on every read.
		/// </summary>
		public virtual OBVEVO.Common.CS.ITimeProvider TimeProvider
		{
			get { return new SimpleTimeProvider(); }
		}


		/// <summary>
		/// This list backs both Objects and EconomicItems, and ObjectItem.Delete removes from it
		/// through EconomicItems.
		/// </summary>
		private ArrayList items= new ArrayList();
		/// <summary>
		/// Закрепление операции
		/// </summary>
		public virtual void OnCommit()
		{
		}

		/// <summary>
		/// A separate list from Objects, and nothing in this class adds to it.
		/// </summary>
		public IList AddedItems
		{	
			 get
			  {	
				  return addedItems;
			  }
		}

	
		
		/// <summary>
		/// Сгенерировать чтото во время загрузки
		/// </summary>
		/// <param name="row"></param>
		public void PreviewRow(PreviewRowBase row)
		{

		}
		#region ICustomFields Members

		public virtual void ChangeFields(IEconomicItem item)
		{}

		public IList CustomFields
		{
			get { return null;}
		}
		public ICustomField AddCustomField(IEconomicItem em, string name, string value)
		{
			return null;
		}
	
		#endregion
		#region IHome Members
		ArrayList buffer= new ArrayList();
		IList addedItems= new ArrayList();
	
		/// <summary>
		/// StartTransaction on a transaction returns a sibling bound to the same home rather than a
		/// nested one. Warnings is always null.
		/// </summary>
		class Transaction: ITransaction
		{
			Home home;

			public Transaction(Home home)
			{
				this.home= home;
			}
		

			#region ITransaction Members

			public void Commit()
			{
				home.OnCommit();				
			}

			public void Rollback()
			{
			}

			public System.Collections.IEnumerable Warnings
			{
				get
				{
					
					return null;
				}
			}

			public ITransaction StartTransaction()
			{
				return new Transaction(home);
			}

			#endregion
		}
	

		public IList Objects
		{
			get { return items; }
		}
		public IList EconomicItems
		{
			get { return Objects; }
		}

		public ITransaction StartTransaction()
		{
			return new Transaction(this);
		}

		#endregion

		#region IEconomicObjects Members

		/// <summary>
		/// The object is already live in Objects when it is returned, whatever the transaction
		/// later does.
		/// </summary>
		public IAccountTransaction AddIncome(ITransaction t)
		{
			Income f= new Income();
			Objects.Add(f);
			return f;
	
		}

		public IAccountTransaction AddOutcome(ITransaction t)
		{
			Outcome f= new Outcome();
			Objects.Add(f);
			return f;
		}

		public IMassaObject AddMassaObject(ITransaction t)
		{
			MassaObject m= new MassaObject();
			Objects.Add(m);
			return m;
		}

		public IMassaCash AddMassaCash(ITransaction t)
		{
			MassaCash m = new MassaCash();
			Objects.Add(m);
			return m;
		}
		
		public IMassaNDS AddMassaNDS(ITransaction t)
		{
			MassaNDS m = new MassaNDS();
			Objects.Add(m);
			return m;
		}
		
		public IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t)
		{
			MassaDeptorsDebt m = new MassaDeptorsDebt();
			Objects.Add(m);
			return m;
		}
		/// <summary>
		/// Найти копию аналогичного объекта в репозиарии
		/// </summary>
		public static IObject FindDuplicate(IHome home, IObject em)
		{
		
			// Always null, so callers never find a duplicate.
			return null;
		}
		/// <summary>
		/// Найти копию аналогичного объекта в репозиарии
		/// </summary>
		public IEconomicItem FindDuplicate(IEconomicItem em)
		{
			// An item that is not an IObject is passed as null; the result is null in either case.
			return FindDuplicate(this, em as IObject);
		}

		#endregion

		/// <summary>
		/// Empties only Objects; AddedItems is left as it is.
		/// </summary>
		public void Clear()
		{
            items.Clear();
		}

    }
	
}
