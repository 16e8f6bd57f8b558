/*
 * Collects counterparties with a positive receivable balance on one date from 1C bookkeeping
 * totals. Import checks the date against the end of the calculated totals and opens the
 * counterparty reference. It then queries totals by counterparty subconto for the listed accounts.
 * For each subconto found in the reference, it sums the non-currency balances into a
 * KmItemDebtorDebt. Only items whose sum is above zero are passed to AddKmItem and OnAppendKmItem.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Km.Debtor
{
	public class DebtorImport1C : KmImportFrom1C, ITaskImport1C
	{
		#region Поля
        private const string IdentifierSubcontoCoAgent = "Контрагенты";
        #endregion ПОЛЯ

        #region КОНСТРУКТОРЫ
        protected DebtorImport1C(DateTime Date)
        {
            this.date = Date;
        }

        public DebtorImport1C(ref IList refKmItems, DateTime Date)
            : this(Date)
		{
			this.m_KmItems = refKmItems;
		}
        #endregion КОНСТРУКТОРЫ

        #region ITaskImport1C Members

        public string NameTask
        {
            get { return "Import DebtorDep from 1C application"; }
        }

        public void Import(IServer1C Server1C)
        {
            // A date later than the end of the calculated totals throws before any notification;
            // the same date or an earlier one proceeds.
            if (DateTime.Compare(this.date, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");
            
            if(Interrupt)
				return;

			OnBeginImportKm();
			if(Interrupt)
				return;

			GALRIRIX.Interop.Application1C.Interfaces.IReference  refCoAgent = Server1C.CreateReference("Справочник.Контрагенты");
    		_itogi = Server1C.CreateBookkeepingTotals();
			_itogi.UseSubconto(IdentifierSubcontoCoAgent);
			// Start and end are both the import date, so the totals cover that single date.
			_itogi.DoQuery(this.date, this.date, "60;62;76");
			_itogi.SelectSubconto(1, "Группа");

            KmItemDebtorDebt kmItemDerDebt = null;
			while(_itogi.GetSubconto(1))
			{
				// Subconto rows whose code has no match in the counterparty reference are skipped
				// without an item.
				if (refCoAgent.FindByCode(_itogi.Subconto().Code, 0))
				{
					if(Interrupt)
						return;
					kmItemDerDebt = new KmItemDebtorDebt();
					kmItemDerDebt.Name = refCoAgent.Description;
					kmItemDerDebt.InventoryNumber = refCoAgent.Code;
					kmItemDerDebt.Adress = refCoAgent.GetAttrib("ЮридическийАдрес").ToString().Trim();
					string _inn = refCoAgent.GetAttrib("ИНН").ToString().Trim();
					// Keeps the text before the first backslash, slash or space, so "123/456"
					// becomes "123". An empty attribute gives an empty string.
					kmItemDerDebt.INN = _inn.Split(new char[] { '\\', '/', ' ' })[0].Trim();
					
					_itogi.SelectAccounts();

					while (_itogi.GetAccount())
					{
						// Currency account rows are left out of the sum; each new item's
						// PriceBalance starts from its default before adding.
						if (!_itogi.Account.IsCurrency)
							kmItemDerDebt.PriceBalance += _itogi.FDB();
					}
					kmItemDerDebt.Comment = "Импортировано из 1С";
					if(Interrupt)
						return;
					// Zero or negative sums are dropped, so only debtors that owe something reach
					// the list.
					if(kmItemDerDebt.PriceBalance > 0)
					{
						AddKmItem(kmItemDerDebt);
						OnAppendKmItem(kmItemDerDebt);
					}
					
				}
			}

            // Reached only when no interrupt occurred; the early returns above skip this end
            // notification.
            OnEndImportKm();
		}
        #endregion
    }
}
