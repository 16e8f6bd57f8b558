/*
 * Reads account 50 totals for a date and returns one cash item per account row, with the row's
 * balance taken as roubles. DoQuery must come first; no calculated-period check is made here.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    public class CashMoneyImport1C : BaseImporter
    {
        #region Methods

        public CashMoneyImport1C() : base() { }
        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            _itogi = Server1C.CreateBookkeepingTotals();
            // No subconto breakdown is set, so rows are per account only.
            _itogi.DoQuery(ItogiOnDate, ItogiOnDate, "50");

            _itogi.SelectAccounts();

        } // DoQuery

        public override IKmItem GetNextKmItem()
        {
            // The parameter is unused; the override just advances to the next account row.
            if (!GetNextSubconto(null))
                return null;

            KmItemMoney moneyImp = new KmItemMoney();

            moneyImp.Name = "Отстаток в кассе";
            // Balance is taken as is, with no currency conversion.
            moneyImp.PriceBalance = _itogi.FDB();
            moneyImp.Valuta = "рубль";
            moneyImp.InventoryNumber = "";
            moneyImp.BankAccount = null;
            moneyImp.MoneyType = MoneyAccountType.CASH;
            moneyImp.Comment = "Импортировано из 1С";
            
            return moneyImp;

        } //GetNextKmItem

        protected override bool GetNextSubconto(IReference SubcontoReference)
        {

            return _itogi.GetAccount();


        }// GetNextSubconto

        #endregion

    }//CashMoneyImport1C

}
