/*
 * Imports fixed assets as KmItemOS entries. DoQuery checks the date, queries totals on "01,02"
 * grouped by the fixed-asset subconto, and opens the fixed-asset reference and a group enum
 * wrapper. GetNextSubconto walks the base cursor and also drops assets whose disposal date falls
 * before the report date. GetNextKmItem then fills the item from the reference and replaces its
 * cost with account balances when they exist.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;

namespace GALRIRIX.KmImport
{
	/// <summary>
	/// Encapsulates class methods.
	/// </summary>
	public class OSImport1C: BaseImporter
	{
        #region Константы
		
		const string nameRefOS = "ОсновныеСредства";
        private const int GroupIndex = 1;

        #endregion
		
        #region Поля

        private DateTime _minDate;
        private IEnum _enumGroup;
		private IReference _rOS;
 
        #endregion

        #region Конструкторы

        public OSImport1C()
		{
		}

        #endregion
		
        #region Методы

        public override void DoQuery(System.DateTime ItogiOnDate, IServer1C Server1C)
		{
            m_ItogiOnDate = ItogiOnDate;
            // Saved here so that the disposal and acquisition dates can later be compared against
            // this value.
            _minDate = Server1C.MinDate();

			if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
				throw(new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!"));

			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.UseSubconto(GALRIRIX.KmImport.OSImport1C.nameRefOS);
            
            // A failed query throws, so the subconto cursor is set only when there is a result.
            if (!this._itogi.DoQuery(m_ItogiOnDate, this.m_ItogiOnDate, "01,02"))
                throw(new InvalidOperationException("Неудалось выполнить запрос."));

			_itogi.SelectSubconto(1, "Группа");

			// Passed to the base GetNextSubconto, which moves this cursor by code; every attribute
			// read in GetNextKmItem comes from the record found there.
			_rOS = Server1C.CreateReference("Справочник." + nameRefOS);
			_rOS.SelectItems(false);
			_rOS.UseDate(m_ItogiOnDate, true);

			_enumGroup = new GALRIRIX.Interop.Application1C.Objects.Enum(Server1C);
		}

		protected override bool GetNextSubconto(IReference SubcontoReference)
		{
			while (base.GetNextSubconto(SubcontoReference))
			{
				DateTime rOut = (DateTime)_rOS.GetAttrib("ДатаВыбытия");

				// An asset is kept when its disposal date is on or after the report date, or when
				// it equals _minDate. An asset disposed of before the report date with any other
				// date is skipped, and the loop moves on.
				if (DateTime.Compare(rOut, m_ItogiOnDate) >= 0 || DateTime.Compare(rOut, _minDate) == 0)
					return true;
			}

			return false;
		}

		public override IKmItem GetNextKmItem()
		{
			if (!this.GetNextSubconto(_rOS))
				return null;

			KmItemOS oKmItem = new KmItemOS
			                   	{
			                   		InventoryNumber = _rOS.Code,
			                   		Name = _rOS.Description,
			                   		DateCreate = (DateTime) _rOS.GetAttrib("ДатаПриобретения")
			                   	};

		    // When the acquisition date equals _minDate, the commissioning date attribute is used
		    // in its place.
		    if (oKmItem.DateCreate == this._minDate) oKmItem.DateCreate = (DateTime)_rOS.GetAttrib("ДатаВводаВЭксплуатацию");
			
			_enumGroup.Update(_rOS.GetAttrib("Группа"));
			
			oKmItem.IdentifierGroupOS = _enumGroup.Identifier().ToString();
			oKmItem.IdGroupOS = (int)_enumGroup.Number();
			// The initial cost from the reference stays only if no "01" balance is found below.
			oKmItem.PriceBalance = (double)_rOS.GetAttrib("ПервоначальнаяСтоимость");
            oKmItem.Comment = "Импортировано из 1С";

			if (_itogi.GetAccount(GroupIndex, "01"))
			{
				oKmItem.PriceBalance = _itogi.FDB();
				// EndCost starts equal to the "01" balance and is reduced only when a "02" balance
				// is found as well.
				oKmItem.EndCost = oKmItem.PriceBalance;
				
				if (_itogi.GetAccount(GroupIndex, "02"))
				{
					// Depreciation is a credit balance on 02. For a cost of 1000 and depreciation
					// of 300, EndCost is 700. Without an 02 balance, EndCost equals the cost.
					double m_DepreciationCost = _itogi.FCB();
					oKmItem.EndCost = oKmItem.PriceBalance - m_DepreciationCost;
				}
			}
			
			return oKmItem;
		}
		#endregion
	}
}
