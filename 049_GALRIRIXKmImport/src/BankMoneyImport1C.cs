/*
 * Turns bank account balances from 1C bookkeeping totals into money items, one per bank account.
 * DoQuery must run first: it checks the date, opens the bank accounts reference and runs a totals
 * query broken down by bank account. Each GetNextKmItem call has GetNextSubconto advance to the
 * next totals row whose code exists in that reference. It copies the account and its bank into
 * BankAccountRefItem and BankRefItem, then sums the row's account balances, converting currency
 * balances to roubles by the rate and multiplicity on the query date. Null means the rows are
 * exhausted.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Summary description for BankMoneyImport1C.
    /// </summary>
    public class BankMoneyImport1C : BaseImporter
    {
        #region Data

        private IReference _bankAccountsRef;
        /// <summary>
        /// Created on the first currency balance and reused by every later call.
        /// </summary>
        private IReference _valutaRef=null;
        private BankAccountRefItem _bankAccountRefItem;
        private IReference _bankRef;
        private DateTime m_QueryDate;

        private IServer1C _server1C;
        private IEnum _bankAccountTypeRef;
        
        #endregion

        #region Methods

        public BankMoneyImport1C() : base() { }
        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            m_ItogiOnDate = ItogiOnDate;
            // A date after the last calculated period is refused before any reference or query is
            // built.
            if (DateTime.Compare(m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

            m_QueryDate = ItogiOnDate;
            _server1C = Server1C;
            _bankAccountTypeRef = new Interop.Application1C.Objects.Enum(Server1C);
            _bankRef = new Interop.Application1C.Objects.Reference(_server1C);

            _bankAccountsRef = Server1C.CreateReference("Справочник.БанковскиеСчета");
            _bankAccountsRef.SelectItems(false);
            _bankAccountsRef.UseDate(ItogiOnDate, true);

            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto("БанковскиеСчета");
            _itogi.DoQuery(ItogiOnDate, ItogiOnDate);

            _itogi.SelectSubconto(1, "Группа");
            
        }// DoQuery

        public override IKmItem GetNextKmItem()
        {
            // The parameter is ignored by this override; it matches rows against _bankAccountsRef
            // instead.
            if (!GetNextSubconto(null))
                return null;


            KmItemMoney bankImp = null;

            _bankAccountRefItem = new BankAccountRefItem();
            _bankAccountRefItem.name = _bankAccountsRef.Description;
            _bankAccountRefItem.code = _bankAccountsRef.Code;
            _bankAccountRefItem.Account = _bankAccountsRef.GetAttrib("Номер").ToString();
            // Loads the bank the account points to, so the following lines read that bank's
            // fields.
            _bankRef.Update(_bankAccountsRef.GetAttrib("БанкОрганизации"));
            BankRefItem tmpBank = new BankRefItem();
            tmpBank.name = _bankRef.Description;
            // The bank code goes into bik; BankRefItem.code is left unset.
            tmpBank.bik = _bankRef.Code;
            tmpBank.legaladdress = _bankRef.GetAttrib("Адрес").ToString();
            tmpBank.phone = _bankRef.GetAttrib("Телефоны").ToString();
            tmpBank.corr = _bankRef.GetAttrib("КоррСчет").ToString();

            _bankAccountRefItem.Bank = tmpBank;

            bankImp = new KmItemMoney();

            bankImp.Name = string.Format("Остатки на р/с №{0} в банке {1} ",
                                    _bankAccountRefItem.Account, 
                                    _bankAccountRefItem.Bank.name );//Отчет в основное поле "наименование объекта"
            _bankAccountTypeRef.Update(_bankAccountsRef.GetAttrib("ТипСчета"));
            bankImp.TypeAccount = _bankAccountTypeRef.Identifier();
            bankImp.MoneyType = MoneyAccountType.BANK;
            bankImp.BankAccount = _bankAccountRefItem;
            bankImp.Comment = "Импортировано из 1С";

            _itogi.SelectAccounts();
            while (_itogi.GetAccount()) {

                // Currency accounts are converted and added here; other accounts fall through to
                // the plain addition below.
                if (_itogi.SelectCurrencies())
                    if (_itogi.GetCurrency()) { 
                        if (_valutaRef == null) { 
                        
                            _valutaRef = new Interop.Application1C.Objects.Reference(_server1C);
                        }
                        _valutaRef.Update(_itogi.Currency);

                        // With several currency accounts, Valuta ends up as the description of the
                        // last one seen.
                        bankImp.Valuta = _valutaRef.Description;
                        
                        // Rate and multiplicity are periodic attributes, read as of the query
                        // date.
                        double valRate = (double)((IReference)_valutaRef.GetAttrib("Курс")).GetValue(m_QueryDate);
                        double valFact = (double)((IReference)_valutaRef.GetAttrib("Кратность")).GetValue(m_QueryDate);
                        double balance = _itogi.FDB();



                        // Example: balance 100, rate 40, multiplicity 10 gives 100 × 40 / 10 = 400
                        // roubles.
                        balance *= valRate;

                        try
                        {
                            balance /= valFact;
                        }
                        catch { 
                        
                        }
                        bankImp.PriceBalance += balance;

                        // Skips the plain-rouble addition below for this account.
                        continue;

                    }

                // Each account row adds its balance to PriceBalance.
                bankImp.PriceBalance += _itogi.FDB();

            
            } // while


            return bankImp;
        }// GetNextKmItem

        protected override bool GetNextSubconto(IReference SubcontoReference)
        {

            while (_itogi.GetSubconto(1))
            {

                // Rows whose code is not in the bank accounts reference are skipped; a match
                // leaves the reference on that account for GetNextKmItem to read.
                if (!_bankAccountsRef.FindByCode(_itogi.Subconto().Code, 0))
                    continue;

                return true;

            }

            return false;
        }// GetNextSubconto

        #endregion
    }

}
