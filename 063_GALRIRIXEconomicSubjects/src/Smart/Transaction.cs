/*
 * Transaction for the staging store. For each item it adds, a matching legal or natural person is
 * created in the original store, filled with a copy of the data and recorded in the staging
 * store's AddedItems. Rollback empties the buffer store.
 */
using System;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects.Smart
{
	/// <summary>
	/// Summary description for SmartTransaction.
	/// </summary>
	internal class Transaction : GALRIRIX.Economic.Import.TransactionWriter
	{
		protected GALRIRIX.Economic.Subjects.Smart.Home Home
		{
			// Null if the base holds a store of another type. The constructor only accepts a
			// Smart.Home.
			get { return home as GALRIRIX.Economic.Subjects.Smart.Home; }
		}

		public Transaction(GALRIRIX.Economic.Subjects.Smart.Home home) : base(home)
		{
		}

		#region TransactionWriter Specific part
		protected override void AddItem(IEconomicItem em, ref OBVEVO.Common.CS.BLL.ITransaction t)
		{
      // Legal persons are chosen by em.Type. Everything else is treated as a natural person, and
      // the cast throws if em is not an INaturalPerson.
      if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
      {
        ILegalPerson item = Home.OriginalHome.AddLegalPerson(t);
        // Data is copied before ChangeFields and PrepareCustomFields run, so both see the imported
        // values.
        LegalPersonUtil.CopyFromTo((ILegalPerson)em, item);
        Home.OriginalHome.ChangeFields(item);
        PrepareCustomFields(item, Home.OriginalHome);
        home.AddedItems.Add(item);
      }
      else
      {
        INaturalPerson item = Home.OriginalHome.AddNaturalPerson(t);
        NaturalPersonUtil.CopyFromTo((INaturalPerson)em, item);
        Home.OriginalHome.ChangeFields(item);
        PrepareCustomFields(item, Home.OriginalHome);
        home.AddedItems.Add(item);
      }
		}

		public override void Rollback()
		{
			// Only the buffer is cleared. Nothing here removes items from the original store or
			// from AddedItems.
			Home.BufferHome.Clear();
		}

		#endregion

	}
}
