/*
 * An in-memory IEOHome. Each Add method builds the concrete item with its parameterless
 * constructor, appends it to Objects and returns it, ignoring the transaction argument. Its
 * transactions forward Commit to the virtual OnCommit and do nothing on Rollback. Custom fields,
 * duplicate lookup and row preview are empty stubs returning null or nothing. Smart.Home uses one
 * instance as the buffer that holds new items before they are copied into the original home.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Mock
{
	public class Home : IEOHome
	{
		/// <summary>
		/// A new SimpleTimeProvider is created on every read.
		/// </summary>
		public virtual ITimeProvider TimeProvider
		{
			get { return new SimpleTimeProvider(); }
		}

		public virtual void OnCommit()
		{
		}

		/// <summary>
		/// Backing list for both Objects and EconomicItems; ObjectItem.Delete removes entries from
		/// it.
		/// </summary>
		private ArrayList m_Objects = new ArrayList();
		public IList AddedItems
		{
			get { return m_AddedItems; }
		}

		/// <summary>
		/// Separate from Objects, and neither Add nor Clear here touches it.
		/// </summary>
		private IList m_AddedItems = new ArrayList();

		public void PreviewRow(PreviewRowBase row)
		{
		}
		public virtual void ChangeFields(IEconomicItem item)
		{
		}

		public System.Collections.IList CustomFields
		{
			get { return null; }
		}
		public ICustomField AddCustomField(IEconomicItem em, string name, string value)
		{
			return null;
		}



		public IList Objects
		{
			get { return m_Objects; }
		}
		public IList EconomicItems
		{
			get { return Objects; }
		}
		public ITransaction StartTransaction()
		{
			return new HomeTransaction(this);
		} 

		/// <summary>
		/// A lightweight transaction bound to one home. Nested transactions share that home, and
		/// Commit only calls OnCommit.
		/// </summary>
		private class HomeTransaction : ITransaction
		{
			private Home m_Home;
			public HomeTransaction(Home home)
			{
				m_Home = home;
			}
			#region ITransaction Members

			public void Commit()
			{
				m_Home.OnCommit();
			}

			public void Rollback()
			{
			}

			public IEnumerable Warnings
			{
				get
				{
					return null;
				}
			}

			public ITransaction StartTransaction()
			{
				return new HomeTransaction(m_Home);
			}

			#endregion
		}

		/// <summary>
		/// The item is built without a home, so ObjectItem.Delete has no home to remove it from.
		/// </summary>
		public IAccountTransaction AddIncome(ITransaction t)
		{
			Income em = new Income();
			Objects.Add(em);
			return em;
		}

		public IAccountTransaction AddOutcome(ITransaction t)
		{
			Outcome em = new Outcome();
			Objects.Add(em);
			return em;
		}

		public IMassaObject AddMassaObject(ITransaction t)
		{
			MassaObject em = new MassaObject();
			Objects.Add(em);
			return em;
		}

		public IMassaCash AddMassaCash(ITransaction t)
		{
			MassaCash em = new MassaCash();
			Objects.Add(em);
			return em;
		}


		public IMassaNDS AddMassaNDS(ITransaction t)
		{
			MassaNDS em = new MassaNDS();
			Objects.Add(em);
			return em;
		}

		public IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t)
		{
			MassaDeptorsDebt em = new MassaDeptorsDebt();
			Objects.Add(em);
			return em;
		}

		/// <summary>
		/// Always returns null, so no item is ever reported as a duplicate.
		/// </summary>
		public static IObject FindDuplicate(IHome home, IObject em)
		{
			return null;
		}

		#region IHome Members

		public IEconomicItem FindDuplicate(IEconomicItem em)
		{
			return FindDuplicate(this as IHome, em as IObject);
		}


		#endregion

		/// <summary>
		/// Empties Objects only; AddedItems keeps its contents.
		/// </summary>
		public void Clear()
		{
			m_Objects.Clear();
		}
	}
}
