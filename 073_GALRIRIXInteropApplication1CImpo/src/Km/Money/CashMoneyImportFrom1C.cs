/*
 * Imports the cash balance for one date from 1C bookkeeping totals as money items. Import queries
 * totals for the listed account on that date. For each account row returned, it adds a KmItemMoney
 * of type CASH with that row's balance and raises the append notification, all between the begin
 * and end notifications.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Import.Km.Money;


namespace GALRIRIX.Interop.Application1C.Import.Km.Money
{
    /// <summary>
    /// Импортирует остаток денежных средств в кассе.
    /// </summary>
    public class CashMoneyImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		#region Конструктор
        protected CashMoneyImportFrom1C(DateTime Date)
        {
            this.date = Date;
        }

        public CashMoneyImportFrom1C(ref IList refKmItems, DateTime Date)
            : this(Date)
		{
            
			this.m_KmItems = refKmItems;
		}
		#endregion

        #region ITaskImport1C Members

        public string NameTask
        {
            get { return "Import money from 1C application"; }
        }

        public void Import(IServer1C Server1C)
        {
			// Interrupt is read only here, so once the query starts every row is processed. Unlike
			// the other imports, this one has no calculated-period check.
			if(Interrupt)
				return;

			OnBeginImportKm();

			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.DoQuery(this.date, this.date, "50");
			_itogi.SelectAccounts();
			while(_itogi.GetAccount() == true)
			{
                KmItemMoney kmItemMoney = new KmItemMoney();
                kmItemMoney.Name = "Отстаток в кассе";
                kmItemMoney.PriceBalance = _itogi.FDB();
                kmItemMoney.Valuta = "рубль";
                kmItemMoney.InventoryNumber = "";
                // Cash has no bank account, so consumers of BankAccount must allow for null.
                kmItemMoney.BankAccount = null;
                kmItemMoney.MoneyType = MoneyAccountType.CASH;
                this.AddKmItem(kmItemMoney);
                OnAppendKmItem(kmItemMoney);
			}

            OnEndImportKm();
		}
        #endregion
    }
}
