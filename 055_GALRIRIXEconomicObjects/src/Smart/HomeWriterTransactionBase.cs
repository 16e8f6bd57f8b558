/*
 * Copies one buffered item into the original home during a write. AddItem compares em.Type exactly
 * against six concrete types, so a type that matches none is skipped silently. For a matching type
 * it creates the counterpart in OriginalHome with the given transaction, copies fields with
 * CopyTo, and lets the home adjust them through ChangeFields. It then prepares custom fields and
 * records the new object in home.AddedItems. Rollback only empties the buffer home; whatever was
 * already written to the original is not touched here.
 */
using System;
using System.Collections.Generic;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects.Smart
{
	class HomeWriterTransactionBase :TransactionWriter
	{
		protected GALRIRIX.Economic.Objects.Smart.Home Home
		{
			get
			{
				return this.home as GALRIRIX.Economic.Objects.Smart.Home;
			}
		}
		public HomeWriterTransactionBase(GALRIRIX.Economic.Objects.Smart.Home home)
			: base(home)
		{
		}
		/// <summary>
		/// t is passed by reference to the original home's Add method.
		/// </summary>
		protected override void AddItem(IEconomicItem em, ref ITransaction t)
		{
			if (em.Type == typeof(Income))
			{
				IAccountTransaction at = Home.OriginalHome.AddIncome(t);
				(em as Income).CopyTo(at);
				Home.OriginalHome.ChangeFields(at);
				PrepareCustomFields(at as ICustomFields, Home.OriginalHome);
				// Applied after ChangeFields and custom-field preparation, so the stored amount is
				// non-negative: -200 becomes 200.
				at.Amount = Math.Abs(at.Amount);
				home.AddedItems.Add(at);
			}
			else if (em.Type == typeof(Outcome))
			{
				IAccountTransaction at = Home.OriginalHome.AddOutcome(t);
				(em as Outcome).CopyTo(at);
				Home.OriginalHome.ChangeFields(at);
				PrepareCustomFields(at as ICustomFields, Home.OriginalHome);
				at.Amount = Math.Abs(at.Amount);
				home.AddedItems.Add(at);
			}
			else if (em.Type == typeof(MassaObject))
			{
				IMassaObject at = Home.OriginalHome.AddMassaObject(t);
				(em as MassaObject).CopyTo(at);
				Home.OriginalHome.ChangeFields(at);
				PrepareCustomFields(at as ICustomFields, Home.OriginalHome);
				home.AddedItems.Add(at);
			}
			else if (em.Type == typeof(MassaCash))
			{
				IMassaCash em2 = Home.OriginalHome.AddMassaCash(t);
				(em as GALRIRIX.Economic.Objects.Massa.MassaCash).CopyTo(em2);
				Home.OriginalHome.ChangeFields(em2);
				PrepareCustomFields(em2 as ICustomFields, Home.OriginalHome);
				home.AddedItems.Add(em2);
			}
			else if (em.Type == typeof(MassaNDS))
			{
				IMassaNDS em2 = Home.OriginalHome.AddMassaNDS(t);
				(em as MassaNDS).CopyTo(em2);
				Home.OriginalHome.ChangeFields(em2);
				PrepareCustomFields(em2 as ICustomFields, Home.OriginalHome);
				home.AddedItems.Add(em2);
			}
			else if (em.Type == typeof(MassaDeptorsDebt))
			{
				IMassaDeptorsDebt em2 = Home.OriginalHome.AddMassaDeptorsDebt(t);
				(em as MassaDeptorsDebt).CopyTo(em2);
				Home.OriginalHome.ChangeFields(em2);
				PrepareCustomFields(em2 as ICustomFields, Home.OriginalHome);
				home.AddedItems.Add(em2);
			}
		}

		/// <summary>
		/// Clears the buffer's Objects list only.
		/// </summary>
		public override void Rollback()
		{
			Home.BufferHome.Clear();
		}
	}
}
