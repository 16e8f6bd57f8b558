/*
 * Builds one material item per 1C material from account 10 totals on a date. DoQuery checks the
 * date, opens the materials reference and runs a query broken down by material. GetNextKmItem
 * relies on the base GetNextSubconto to reach the next non-group material found in the reference,
 * copies its name, code and unit, and sums balances and quantities across its account rows.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for MaterialImport1C.
    /// </summary>
    public class MaterialImport1C : BaseImporter
    {
        #region Data

        private IReference _materialsRef;
        private IReference _unitRef;
        private const string __matAnalytic = "Материалы";

        #endregion

        #region Methods

        public MaterialImport1C() : base() { }
        public override void DoQuery(System.DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");


            _materialsRef = Server1C.CreateReference(string.Format("{0}.{1}", "Справочник", __matAnalytic));
            _materialsRef.SelectItems(false);
            _materialsRef.UseDate(m_ItogiOnDate, false);

            _unitRef = new Reference(Server1C);


            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto(__matAnalytic, "", 1, false);
            // A failed query throws instead of leaving an empty walk.
            if (!_itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate, "10")) {
                
                throw new InvalidOperationException("Неудалось выполнить запрос.");

            }
            _itogi.SelectSubconto(1, "Группа");
            
        }// DoQuery

        public override IKmItem GetNextKmItem()
        {
            if (!GetNextSubconto(_materialsRef))
                return null;
            KmItemMaterial aNomensread = new KmItemMaterial();

            // Name and code come from the reference entry that GetNextSubconto positioned.
            aNomensread.Name = _materialsRef.Description;
            aNomensread.InventoryNumber = _materialsRef.Code;

            aNomensread.Comment = string.Format("Код {0}. Импортировано из 1С", aNomensread.InventoryNumber);

            // Loads the material's unit, so its short name becomes CountUnit and its full name
            // becomes FullUnitName.
            _unitRef.Update(_materialsRef.GetAttrib("ЕдиницаИзмерения"));
            aNomensread.CountUnit = _unitRef.Description;
            aNomensread.FullUnitName = _unitRef.GetAttrib("ПолнНаименование").ToString().Trim();

            _itogi.SelectAccounts();
            while (_itogi.GetAccount()) {

                // Balances of all account rows are summed.
                aNomensread.PriceBalance += _itogi.FDB();

                // Quantity is added only for accounts whose IsAmount is true; for example, rows
                // with quantities 3 and 2 give Count 5.
                if (_itogi.Account.IsAmount)
                    aNomensread.Count += _itogi.FDB("A");
            
            }
            return aNomensread;


        }// GetNextKmItem
        #endregion
    }
}
