/*
 * Builds one material item per material subconto found in the 1C totals for one date. Each item
 * gets its summed balance and, from amount-tracked account rows, its summed quantity. Import
 * checks the date against the calculated totals and raises the begin notification. It then queries
 * account totals with materials as the first subconto. For each subconto found in the material
 * reference, it fills the name, code and unit data and adds the item. Unlike the debtor import,
 * items are added whatever their balance.
 */
using System.Collections;
using GALRIRIX.Interop.Application1C.Interfaces;
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
    /// <summary>
    /// Импортирует остатки материалов.
    /// </summary>
    public class MaterialImportFrom1C : KmImportFrom1C, ITaskImport1C
	{
		#region Поля


        private const string SubcontoMaterial = "Материалы";

		#endregion

        #region конструктор
        protected MaterialImportFrom1C(DateTime Date)
        {
            this.date = Date;
        }

        public MaterialImportFrom1C(ref IList refKmItems, DateTime Date)
            : this(Date)
		{
			this.m_KmItems = refKmItems;
		}
		#endregion

        #region ITaskImport1C Members

        public string NameTask
        {
            get { return "Import material from 1C application"; }
        }

        public void Import(IServer1C Server1C)
        {

            // A date past the end of the calculated totals throws before the begin notification is
            // raised.
            if (DateTime.Compare(this.date, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");
            //Начало операций импорта
			OnBeginImportKm();
			if(Interrupt)
				return;

			IReference refMaterial = Server1C.CreateReference("Справочник.Материалы");
			refMaterial.SelectItems(false);
            refMaterial.UseDate(this.date, false);
			// A single reference object is reused for every material and re-pointed with Update to
			// that material's unit.
			IReference unitParent = new Objects.Reference(Server1C);
			_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.UseSubconto(SubcontoMaterial, "", 1, false);
			// Start and end are both the import date, so only balances on that date are read.
			_itogi.DoQuery(this.date, this.date, "10");
			_itogi.SelectSubconto(1, "Группа");
            KmItemMaterial kmItem = null;
			while(_itogi.GetSubconto(1))
			{
				// Subconto rows whose code is not in the material reference produce no item.
				if (refMaterial.FindByCode(_itogi.Subconto().Code, 0))
				{
					// Returning here skips OnEndImportKm; items already added remain.
					if(Interrupt)
						return;
					kmItem = new KmItemMaterial();
					kmItem.Name = refMaterial.Description;
					kmItem.InventoryNumber = refMaterial.Code;

					unitParent.Update(refMaterial.GetAttrib("ЕдиницаИзмерения"));
					kmItem.CountUnit = unitParent.Description;
					kmItem.FullUnitName = unitParent.GetAttrib("ПолнНаименование").ToString().Trim();
					_itogi.SelectAccounts();
					while (_itogi.GetAccount())
					{
                        // Added rather than assigned, so balances of all account rows are summed.
                        kmItem.PriceBalance += _itogi.FDB();
						// Quantity is added only for rows of accounts flagged IsAmount; other rows
						// add value but leave Count unchanged.
						if (_itogi.Account.IsAmount)
							kmItem.Count += _itogi.FDB("A");
					}
					this.AddKmItem(kmItem);
					this.OnAppendKmItem(kmItem);
				}
			}

            //Окончание операций импорта
            OnEndImportKm();
		}
        #endregion
    }
}
