/*
 * Home that stages new objects in a private Mock.Home buffer and later copies them into a wrapped
 * original home. Add calls go only to the buffer. StartTransaction hands out a Smart
 * TransactionWriter, which creates matching objects in OriginalHome from buffered items and clears
 * the buffer on rollback. An optional checker is passed through to the HomeWriter base.
 */
using Mck= GALRIRIX.Economic.Objects.Mock;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.AccountTransactions;
 
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Massa;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.Data;
using OBVEVO.Common.CS.UI;
using ArrayList = System.Collections.ArrayList;




namespace GALRIRIX.Economic.Objects.Smart
{
	/// <summary>
	/// Описание домашнего объекта
	/// </summary>
	public class Home: HomeWriter,IEOHome
	{
		public IEOHome OriginalHome
		{
			// Null when the wrapped home is not an IEOHome.
			get {return original_home as IEOHome ;}
		}

		public Mck.Home BufferHome
		{
			// Both constructors hand the base a new Mock.Home, which is what this cast expects.
			get {return buffer_home as GALRIRIX.Economic.Objects.Mock.Home; }
		}

		#region Home ctor
		/// <param name="original_home"></param>
		public Home(IEOHome original_home):base(original_home, new GALRIRIX.Economic.Objects.Mock.Home())
		{}
		/// <param name="original_home"></param>
		/// <param name="checker"></param>
		public Home(IEOHome original_home, GALRIRIX.Economic.Import.IChecker checker):base(original_home, new GALRIRIX.Economic.Objects.Mock.Home(), checker)
		{}
		#endregion

    #region IHome Members

    public override ITransaction StartTransaction()
    {
      return new TransactionWriter(this);
    }

    #endregion


		#region IEOHome Members
		/// <summary>
		/// Objects added here exist only in the buffer until a TransactionWriter copies them.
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
