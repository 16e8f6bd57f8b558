/*
 * A buffered IEOHome. Each Add method creates the item in its own Mock.Home buffer rather than the
 * original home. The base HomeWriter receives both homes. StartTransaction returns a
 * HomeWriterTransactionBase, whose AddItem copies buffered items into the original home and whose
 * Rollback empties the buffer.
 */
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Mock;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects;
using OBVEVO.Common.CS;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Smart
{
	public class Home : HomeWriter, IEOHome
	{
		#region accessors
		/// <summary>
		/// Null when the original home passed to the base is not an IEOHome.
		/// </summary>
		public IEOHome OriginalHome
		{
			get
			{
				return original_home as IEOHome;
			}
		}
		public GALRIRIX.Economic.Objects.Mock.Home BufferHome
		{
			get
			{
				return buffer_home as GALRIRIX.Economic.Objects.Mock.Home;
			}
		}
		#endregion
		#region ctor
		/// <summary>
		/// Each constructor creates a new, empty buffer, so separate Smart homes never share
		/// buffered items.
		/// </summary>
		public Home(IEOHome original_home)
			: base(original_home, new Mock.Home())
		{
		}
		public Home(IEOHome original_home, IChecker checker)
			: base(original_home, new Mock.Home(), checker)
		{
		}
		#endregion
		#region methods
		/// <summary>
		/// Returns the writer transaction that knows how to copy each item type into OriginalHome.
		/// </summary>
		public override ITransaction StartTransaction()
		{
			return new HomeWriterTransactionBase(this);
		}


		/// <summary>
		/// The transaction is passed on, but the buffer's Add ignores it.
		/// </summary>
		public IAccountTransaction AddIncome(ITransaction t)
		{
			return BufferHome.AddIncome(t);
		}

		public IAccountTransaction AddOutcome(ITransaction t)
		{
			return BufferHome.AddOutcome(t);
		}

		public IMassaObject AddMassaObject(ITransaction t)
		{
			return BufferHome.AddMassaObject(t);
		}

		public IMassaCash AddMassaCash(ITransaction t)
		{
			return BufferHome.AddMassaCash(t);
		}

		public IMassaNDS AddMassaNDS(ITransaction t)
		{
			return BufferHome.AddMassaNDS(t);
		}

		public IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t)
		{
			return BufferHome.AddMassaDeptorsDebt(t);
		}


		#endregion
	}
}
