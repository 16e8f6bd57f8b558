/*
 * Reads account 19 totals for a date and returns one KmItemNDS per account row, carrying that
 * row's balance. DoQuery must come first and makes no calculated-period check.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for NDSImport1C.
    /// </summary>
    public class NDSImport1C : BaseImporter
    {
        #region Methods

        public NDSImport1C() : base(){}
        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate, "19");

            _itogi.SelectAccounts();
            
        }// DoQueey

        public override IKmItem GetNextKmItem()
        {
            // The override ignores the parameter and just advances to the next account row.
            if (GetNextSubconto(null) == false)
                return null;

            KmItem item = new KmItemNDS();
            item.Name = "НДС";
            // Balance is taken as is; count and unit come from KmItemNDS.
            item.PriceBalance = _itogi.FDB();
            item.InventoryNumber = "";

            item.Comment = "Импортировано из 1С";
            return item;
        }// GetNextKmItem

        protected override bool GetNextSubconto(IReference SubcontoReference)
        {

            return _itogi.GetAccount();

        }// GetNExtSubconto

        #endregion
    }
}
