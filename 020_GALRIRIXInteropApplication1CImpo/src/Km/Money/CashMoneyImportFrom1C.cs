/*
 * Turns the totals on the listed cash account at the chosen date into money items of CASH type in
 * roubles. It makes one item per account row, with no bank account and an empty inventory number.
 * This import does not compare the date with the calculated period end.
 */
using System;
using System.Collections;

using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
	/// <summary>
	/// Summary description for CashMoneyImportFrom1C.
	/// </summary>
	public class CashMoneyImportFrom1C  :  KmImportFrom1C, ITaskImport1C 
	{
		protected CashMoneyImportFrom1C(DateTime Date):base()
		{
			this.date = Date;
		}

		public CashMoneyImportFrom1C(ref IList refKmItems, DateTime Date) : this(Date)
		{
			this.m_KmItems = refKmItems;
		}

		#region Impliment ITaskImport1C


		public string NameTask
		{
			get { return "Import money from 1C application";}
		}

		public void Import(IServer1C Server1C)
		{

			if (this.Interrupt) return;

			this.OnBeginImportKm();

			this._itogi = Server1C.CreateBookkeepingTotals();
			this._itogi.DoQuery(this.date, this.date, "50");
			this._itogi.SelectAccounts();
			
			while(this._itogi.GetAccount())
			{
				KmItemMoney km = new KmItemMoney();
				
				km.Name = "Отстаток в кассе";
				// Assigned rather than summed, because each account row becomes its own item.
				km.PriceBalance = this._itogi.FDB();
				km.Valuta = "рубль";
				km.InventoryNumber = "";
				km.BankAccount = null;
				km.MoneyType = MoneyAccountType.CASH;
				
				this.AddKmItem(km);
				this.OnAppendKmItem(km);
			}

			this.OnEndImportKm();
		}

		#endregion

	}
}
