/*
 * Staging store for import. New persons are created in a private in-memory buffer, while the
 * duplicate-matching flag is read from and written to the original store. Its transactions are
 * Smart.Transaction, which copies items into the original store and on rollback empties the
 * buffer.
 */
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.Hook;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Smart
{
	/// <summary>
	/// Summary description for SmartHome.
	/// </summary>
	public class Home : GALRIRIX.Economic.Import.HomeWriter, IESHome
	{
    public IESHome OriginalHome
    {
      // Casts the original store held by the base class. Both constructors pass an IESHome.
      get { return original_home as IESHome; }
    }

    public Mock.Home BufferHome
    {
      get { return buffer_home as Mock.Home; }
    }

		/// <summary>
		/// Each instance gets its own fresh buffer store.
		/// </summary>
		public Home(IESHome original_home) : base(original_home, new Mock.Home())
		{
			
		}

    public Home(IESHome original_home, IChecker checker) : base(original_home, new Mock.Home(), checker)
    {
    }


   #region Transaction - Specific part
    public override OBVEVO.Common.CS.BLL.ITransaction StartTransaction()
    {
     return new Transaction(this);
    }
   #endregion

   #region IESHome Members

   public INaturalPerson AddNaturalPerson(OBVEVO.Common.CS.BLL.ITransaction t)
   {
    // Goes to the buffer, not the original store. The original receives a copy only through the
    // transaction.
    return BufferHome.AddNaturalPerson(t);
   }

   public ILegalPerson AddLegalPerson(OBVEVO.Common.CS.BLL.ITransaction t)
   {
    return BufferHome.AddLegalPerson(t);
   }

   public bool UseInitialForDuplicates
   {
    get
    {
     return OriginalHome.UseInitialForDuplicates;
    }
    set
    {
     OriginalHome.UseInitialForDuplicates = value;
    }
   }

   #endregion

  }
}
