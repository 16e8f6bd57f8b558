/*
 * Turns counterparty balances into debtor debt items. DoQuery checks the date against the
 * calculated period and opens the counterparty reference. It then queries totals by counterparty
 * subconto on accounts "60;62;76". Each GetNextKmItem call moves the reference to the next
 * matching counterparty, copies its requisites, and sums that counterparty's non-currency account
 * balances. Because the query cursor and the reference cursor are shared fields, DoQuery must run
 * before any GetNextKmItem call.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;
using GALRIRIX.KmImport;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Encapsulates class methods.
    /// </summary>
    public class DebtorDeptsImport1C : BaseImporter
    {
        public DebtorDeptsImport1C()
        {
        }

        private IReference referenceCounterparties; 
        private const string CounterpartiesReference = "Контрагенты";


        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            this.m_ItogiOnDate = ItogiOnDate;

            // A date later than the end of the calculated period is rejected before any query is
            // built.
            if (DateTime.Compare(this.m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw(new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!"));

            referenceCounterparties = Server1C.CreateReference("Справочник." + CounterpartiesReference);

            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto(GALRIRIX.KmImport.DebtorDeptsImport1C.CounterpartiesReference);


            if (!(this._itogi.DoQuery(this.m_ItogiOnDate, this.m_ItogiOnDate, "60;62;76")))
                throw(new InvalidOperationException("Неудалось выполнить запрос."));

            // Positions the group-1 subconto cursor that GetNextSubconto walks.
            _itogi.SelectSubconto(1, "Группа");
        }

        public override GALRIRIX.KmImport.IKmItem GetNextKmItem()
        {
            if (!this.GetNextSubconto(this.referenceCounterparties))
                return null;

            KmItemDebtorDebt currentItem = new KmItemDebtorDebt();

            currentItem.Name = this.referenceCounterparties.Description;
            currentItem.InventoryNumber = this.referenceCounterparties.Code;
            currentItem.Adress = this.referenceCounterparties.GetAttrib("ЮридическийАдрес").ToString().Trim();
            currentItem.Comment = "Импортировано из 1С";

            string mINN = this.referenceCounterparties.GetAttrib("ИНН").ToString().Trim();
            // Keeps only the part before the first backslash, slash or space, so
            // "1234567890/123456789" gives "1234567890". An empty INN gives an empty string,
            // because Split still returns one element.
            currentItem.INN = mINN.Split(new char[] {'\\', '/', ' '})[0].Trim();

            // Accounts are reselected for each counterparty, and PriceBalance starts at 0 on the
            // new item, so every item holds only its own sum; accounts marked IsCurrency add
            // nothing.
            _itogi.SelectAccounts();
            while (this._itogi.GetAccount())
                if (!this._itogi.Account.IsCurrency)
                    currentItem.PriceBalance += this._itogi.FDB();

            currentItem.Comment = "Импортировано из 1С";

            // The flag is read after the item has been built, so when interrupted the finished
            // item is dropped and null is returned, the same result as running out of data.
            if (this.Interrupt)
                return null;
            else
                return currentItem;
        }

        /// <summary>
        /// Unlike the base version, this override does not skip group records; it returns on the
        /// first subconto whose code is found in the reference.
        /// </summary>
        protected override bool GetNextSubconto(IReference SubcontoReference)
        {
            while (this._itogi.GetSubconto(1))
                if (SubcontoReference.FindByCode(this._itogi.Subconto().Code, 0))
                    return true;

            return false;
        }
    }
}
