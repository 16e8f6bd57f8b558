/*
 * Builds cash balance items from the bookkeeping totals. DoQuery runs a totals query whose start
 * and end are both ItogiOnDate, filtered to account "50", and selects its accounts. Each later
 * GetNextKmItem call moves to the next account and wraps its FDB balance in a KmItemMoney of type
 * CASH. It returns null once the accounts run out.
 */
using System;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	public class CashMoneyImport1C: BaseImporter
	{
		public CashMoneyImport1C()
		{
		}

		#region Import1CBase Members

		public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
		{
			this.m_ItogiOnDate = ItogiOnDate;

			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.DoQuery(ItogiOnDate, ItogiOnDate, "50");

			_itogi.SelectAccounts();
		}

		public override IKmItem GetNextKmItem()
		{
			if (!GetNextSubconto(null))
				return null;

			return new KmItemMoney()
			            	{
			            		Name = "Отстаток в кассе" ,
			            		PriceBalance = _itogi.FDB(),
			            		Valuta = "рубль" ,
			            		InventoryNumber = string.Empty ,
			            		BankAccount = null ,
			            		MoneyType = MoneyAccountType.CASH,
                                Comment = "Импортировано из 1С"
			            	};
		}

		/// <summary>
		/// The reference argument is ignored, and the code steps by account instead of by subconto,
		/// so DoQuery must have called SelectAccounts first.
		/// </summary>
		protected override bool GetNextSubconto(IReference SubcontoReference)
		{
			return _itogi.GetAccount();
		}

		#endregion
	}
}
