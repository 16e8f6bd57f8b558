/*
 * Builds one item per construction object from account 08 totals on a date. DoQuery checks the
 * date, opens the construction objects reference and runs the query broken down by that subconto.
 * GetNextSubconto then keeps the current subconto in m_SubContoRef, skipping groups and codes
 * absent from the reference, and GetNextKmItem builds the item from it.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.KmImport;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for WorkInProcImport1C.
    /// </summary>
    public class WorkInProcImport1C : BaseImporter
    {
        #region Data

        private const int __subcontoGroupPrior = 1;
        private const string __CDBAnalytic = "ОбъектыСтроительства";
        private IReference _cdbRef;
        /// <summary>
        /// Shared between GetNextSubconto, which sets it, and GetNextKmItem, which reads code and
        /// name from it.
        /// </summary>
        private ISubconto m_SubContoRef;

        #endregion

        #region Methods

        public WorkInProcImport1C() : base() { }
        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

            _itogi = Server1C.CreateBookkeepingTotals();

            _cdbRef = Server1C.CreateReference(string.Format("{0}.{1}", "Справочник", __CDBAnalytic));

            _cdbRef.SelectItems(false);
            _cdbRef.UseDate(ItogiOnDate, true);

            _itogi.UseSubconto(__CDBAnalytic);
            _itogi.DoQuery(ItogiOnDate, ItogiOnDate, "08");

            _itogi.SelectSubconto(1, "Группа");

        }// DoQuery

        public override IKmItem GetNextKmItem()
        {

            if (!GetNextSubconto(null))
                return null;


            KmItem item = new KmItemWorkInProc();
            item.InventoryNumber = m_SubContoRef.Code;
            // Name comes from the subconto, trimmed, not from _cdbRef.
            item.Name = m_SubContoRef.Description.Trim();
            item.Comment = "Импортировано из 1С";
            
            _itogi.SelectAccounts();
            // Only the first account row is read; with no rows PriceBalance stays 0.
            if (_itogi.GetAccount())
                item.PriceBalance = _itogi.FDB();

            return item;

        }// GetNextKmItem

        protected override bool GetNextSubconto(IReference SubcontoReference)
        {

            while (_itogi.GetSubconto(__subcontoGroupPrior))
            {

                #region Get object construction analytic

                m_SubContoRef = _itogi.Subconto();

                // The reference is used only as a filter; the found entry is not read.
                if (!_cdbRef.FindByCode(m_SubContoRef.Code, 0))
                    continue;

                if (m_SubContoRef.IsGroup())
                    continue;

                return true;
                #endregion
            }

            return false;
        }// GetNextSubconto

        #endregion
    }

}
