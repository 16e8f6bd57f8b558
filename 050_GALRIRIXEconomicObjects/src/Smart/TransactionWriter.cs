/*
 * Commits a Smart.Home's buffered objects into its original home. AddItem dispatches on the item's
 * exact Type and asks OriginalHome to create a matching object. It then copies the buffered fields
 * into that object, lets the original home adjust fields and prepare custom fields, and records
 * the new object in AddedItems. Items of any other Type are skipped. Rollback empties the buffer
 * instead of writing it.
 */
using System;
using Common= GALRIRIX.Economic.Import; 
using Obj= GALRIRIX.Economic.Objects;
using System.Collections.Generic;
using GALRIRIX.Economic.Objects.AccountTransactions;
 
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Objects.Massa;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.UI;


namespace GALRIRIX.Economic.Objects.Smart
{
	/// <summary>
	/// Summary description for TransactionWriter
	/// </summary>
	internal class TransactionWriter: Common.TransactionWriter
	{
		#region Helper methods
		protected GALRIRIX.Economic.Objects.Smart.Home Home
		{
			// Null when the base home is not a Smart.Home; the constructor only accepts
			// Smart.Home.
			get {return home as GALRIRIX.Economic.Objects.Smart.Home;}
		}

		#region TransactionWriter ctor
		/// <param name="home"></param>
		public TransactionWriter(GALRIRIX.Economic.Objects.Smart.Home home):base(home)
		{}
		#endregion

		/// <summary>
		/// Matching is by exact Type, so an item whose Type is none of these six is ignored. CopyTo
		/// runs before ChangeFields and PrepareCustomFields, so those hooks see the copied values.
		/// </summary>
		protected override void AddItem(Common.IEconomicItem em, ref ITransaction t)
		{
			if (em.Type == typeof(Income))
			{
				GALRIRIX.Economic.Objects.IAccountTransaction transaction= Home.OriginalHome.AddIncome(t);
				(em as Income).CopyTo(transaction);
				Home.OriginalHome.ChangeFields(transaction);
				Common.TransactionWriter.PrepareCustomFields(transaction as Common.ICustomFields,Home.OriginalHome);
				// Amount is forced positive after the hooks, so a copied -200 is stored as 200
				// whatever ChangeFields left.
				transaction.Amount= System.Math.Abs(transaction.Amount);
				home.AddedItems.Add(transaction);
			}
			else if (em.Type == typeof(Outcome))
			{
				GALRIRIX.Economic.Objects.IAccountTransaction transaction= Home.OriginalHome.AddOutcome(t);
				(em as Outcome).CopyTo(transaction);
				Home.OriginalHome.ChangeFields(transaction);
				Common.TransactionWriter.PrepareCustomFields(transaction as Common.ICustomFields,Home.OriginalHome);
				// Same as for incomes: a copied -200 is stored as 200 after the hooks run.
				transaction.Amount= System.Math.Abs(transaction.Amount);
				home.AddedItems.Add(transaction);
			}
			else if (em.Type == typeof(MassaObject))
			{
				GALRIRIX.Economic.Objects.IMassaObject mo= Home.OriginalHome.AddMassaObject(t);
				(em as MassaObject).CopyTo(mo);
				Home.OriginalHome.ChangeFields(mo);
				Common.TransactionWriter.PrepareCustomFields(mo as Common.ICustomFields,Home.OriginalHome);
				home.AddedItems.Add(mo);
			}
			else if (em.Type == typeof(MassaCash))
			{
				GALRIRIX.Economic.Objects.IMassaCash mc= Home.OriginalHome.AddMassaCash(t);
				(em as MassaCash).CopyTo(mc);
				Home.OriginalHome.ChangeFields(mc);
				Common.TransactionWriter.PrepareCustomFields(mc as Common.ICustomFields,Home.OriginalHome);
				home.AddedItems.Add(mc);
			}
			else if (em.Type == typeof(MassaNDS))
			{
				GALRIRIX.Economic.Objects.IMassaNDS mc= Home.OriginalHome.AddMassaNDS(t);
				(em as MassaNDS).CopyTo(mc);
				Home.OriginalHome.ChangeFields(mc);
				Common.TransactionWriter.PrepareCustomFields(mc as Common.ICustomFields,Home.OriginalHome);
				home.AddedItems.Add(mc);
			}
			else if (em.Type == typeof(MassaDeptorsDebt))
			{
				GALRIRIX.Economic.Objects.IMassaDeptorsDebt mc= Home.OriginalHome.AddMassaDeptorsDebt(t);
				(em as MassaDeptorsDebt).CopyTo(mc);
				Home.OriginalHome.ChangeFields(mc);
				Common.TransactionWriter.PrepareCustomFields(mc as Common.ICustomFields,Home.OriginalHome);
				home.AddedItems.Add(mc);
			}
		}


		public override void Rollback()
		{
			// Only the buffer is emptied; objects that AddItem already created in OriginalHome are
			// not removed here.
			Home.BufferHome.Clear();
		}


		#endregion
	}
}
