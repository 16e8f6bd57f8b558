/*
 * Imports construction objects as work-in-progress items. DoQuery opens the construction-object
 * reference and queries totals on account "08" grouped by that subconto. GetNextSubconto stores
 * the current subconto in _subcontoConstObject, and GetNextKmItem reads the code and name from
 * that field and the balance from the first account. The two calls share that field, so
 * GetNextKmItem depends on the position GetNextSubconto leaves behind.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	public class WorkInProcImport1C: BaseImporter
	{
        #region Константы

        private const int GroupIndex = 1;
		const string nameRefConstructionObject = "ОбъектыСтроительства";

        #endregion
        
        #region Поля

        private IReference referenceConstructionObject; 
		/// <summary>
		/// Written by GetNextSubconto and read by GetNextKmItem for the same entry.
		/// </summary>
		private ISubconto _subcontoConstObject;

        #endregion

        #region Конструкторы

        public WorkInProcImport1C()
		{
		}

        #endregion
		
        #region Методы

        public override void DoQuery(System.DateTime ItogiOnDate, IServer1C Server1C)
		{
            this.m_ItogiOnDate = ItogiOnDate;

			// Dates after the end of the calculated period are rejected before the query is built.
			if (DateTime.Compare(this.m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
				throw(new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!"));

			this._itogi = Server1C.CreateBookkeepingTotals();


			
			referenceConstructionObject = Server1C.CreateReference("Справочник." + nameRefConstructionObject);
			referenceConstructionObject.SelectItems(false);
			referenceConstructionObject.UseDate(ItogiOnDate, true);

            _itogi.UseSubconto(GALRIRIX.KmImport.WorkInProcImport1C.nameRefConstructionObject);
            _itogi.DoQuery(ItogiOnDate, ItogiOnDate, "08");
            
			_itogi.SelectSubconto(1, "Группа");
		}

		public override IKmItem GetNextKmItem()
		{
            // The argument is ignored; the override always searches referenceConstructionObject.
            if (!GetNextSubconto(null))
                return null;

            KmItem currentItem = new KmItemWorkInProc();

            currentItem.InventoryNumber = this._subcontoConstObject.Code;
            currentItem.Name = ((string)this._subcontoConstObject.Description).Trim();
            currentItem.Comment = "Импортировано из 1С";

            _itogi.SelectAccounts();
            // Only the first account's balance is taken; with no account, PriceBalance stays 0.
            if (_itogi.GetAccount())
                currentItem.PriceBalance = _itogi.FDB();

            return currentItem;
        }

		protected override bool GetNextSubconto(IReference SubcontoReference)
		{
			while (this._itogi.GetSubconto(GroupIndex))
			{
                this._subcontoConstObject = this._itogi.Subconto();
                // The group check is made on the subconto value, not on the reference, and entries
                // with no matching code in the reference are passed over.
                if (this.referenceConstructionObject.FindByCode(this._subcontoConstObject.Code, 0) && !this._subcontoConstObject.IsGroup())
					return true;
			}

			return false;
		}

		#endregion
	}
}
