/*
 * Imports materials as KmItemMaterial entries. DoQuery checks the date, opens the materials
 * reference and an empty unit reference, and queries totals on account "10" grouped by the
 * materials subconto. GetNextKmItem relies on the base GetNextSubconto to move the reference to
 * the next non-group material. It then reads the name, code and unit and sums the balances and
 * quantities of every account for that material. DoQuery must run first, because the reference and
 * the query cursor are fields it sets up.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Encapsulates class methods.
    /// </summary>
    public class MaterialImport1C : BaseImporter
    {
        public MaterialImport1C()
        {
        }

        private IReference referenceGoods;
        /// <summary>
        /// Created empty once and re-pointed with Update at each material's unit attribute.
        /// </summary>
        private IReference rMeasureUnit; // rUnit
        private const string GoodsReference = "Материалы";

        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            this.m_ItogiOnDate = ItogiOnDate;

            // A date after the end of the calculated period throws before anything is opened.
            if (DateTime.Compare(this.m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw(new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!"));

            referenceGoods = Server1C.CreateReference("Справочник." + GALRIRIX.KmImport.MaterialImport1C.GoodsReference);
            referenceGoods.SelectItems(false);
            referenceGoods.UseDate(this.m_ItogiOnDate, false);            
            rMeasureUnit = new Reference(Server1C);
			
            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto(GALRIRIX.KmImport.MaterialImport1C.GoodsReference, "", 1, false);


            // A failed query throws at once, so GetNextKmItem never runs against an empty result.
            if (!this._itogi.DoQuery(this.m_ItogiOnDate, this.m_ItogiOnDate, "10"))
                throw(new InvalidOperationException("Неудалось выполнить запрос."));

            _itogi.SelectSubconto(1, "Группа");
        }

        public override GALRIRIX.KmImport.IKmItem GetNextKmItem()
        {
            // Uses the inherited GetNextSubconto, which skips entries whose code is not in the
            // reference and also skips group records.
            if (!this.GetNextSubconto(this.referenceGoods))
                return null;

            KmItemMaterial currentItem = new KmItemMaterial();

            currentItem.Name = this.referenceGoods.Description;
            currentItem.InventoryNumber = this.referenceGoods.Code;
            // For code "00012" this gives "Код 00012. Импортировано из 1С".
            currentItem.Comment = string.Format("Код {0}. Импортировано из 1С", currentItem.InventoryNumber);

            rMeasureUnit.Update(this.referenceGoods.GetAttrib("ЕдиницаИзмерения"));
            currentItem.CountUnit = rMeasureUnit.Description;
            currentItem.FullUnitName = rMeasureUnit.GetAttrib("ПолнНаименование").ToString().Trim();

            // Reselected for each material, so the sums start from 0 on every new item.
            this._itogi.SelectAccounts();
            // Balances of all accounts are summed; quantity is read only from accounts that keep
            // quantity totals.
            while (this._itogi.GetAccount())
            {
                // With two accounts at 500 and 300, where only the second keeps quantity with
                // FDB("A") equal to 12, the result is PriceBalance 800 and Count 12.
                currentItem.PriceBalance += this._itogi.FDB();

                if (this._itogi.Account.IsAmount)
                    currentItem.Count += this._itogi.FDB("A");
            }
            
            return currentItem;
        }
    }
}
