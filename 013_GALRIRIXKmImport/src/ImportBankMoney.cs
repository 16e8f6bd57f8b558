/*
 * Imports bank account balances. BankMoneyImport1C walks the bank-account subconto of a totals
 * query and, for each account found, builds a KmItemMoney of type BANK. It attaches a
 * BankAccountRefItem that holds the account's requisites and a BankRefItem for its bank. DoQuery
 * creates the totals query, the bank-account reference, an empty bank reference and an enum
 * wrapper. GetNextKmItem reuses these on every call, re-pointing each at the current record.
 * Balances in a currency are converted with the rate and multiplicity of that currency on the
 * query date, and all other balances are added as they are.
 */
using System;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.KmImport
{
    /// <summary>
    /// Serializable holder for a bank account's name, code, number and bank.
    /// </summary>
    [Serializable]
    public class BankAccountRefItem: IBankAccountRefItem
    {
        private string m_name;
        private string m_Account;
        private string m_code;
        private IBankRefItem m_Bank;

        public BankAccountRefItem()
        {
        }

        #region IBankAccountRefItem Members

        public string name
        {
            get
            {
                return m_name;
            }
            set
            {
                m_name = value;
            }
        }

        public string code
        {
            get
            {
                return m_code;
            }
            set
            {
                m_code = value;
            }
        }

        public string Account
        {
            get
            {
                return m_Account;
            }
            set
            {
                m_Account = value;
            }
        }

        public IBankRefItem Bank
        {
            get
            {
                return m_Bank;
            }
            set
            {
                m_Bank = value;
            }
        }
        #endregion
    }

    public class BankMoneyImport1C : BaseImporter
    {
        #region Поля

        /// <summary>
        /// Cursor over the bank-account reference. GetNextSubconto moves it, and GetNextKmItem
        /// reads the current record from it.
        /// </summary>
        private IReference _referenceBankAccounts;
        private BankAccountRefItem _bankAccountRefItem;
        /// <summary>
        /// Created empty in DoQuery and re-pointed on each item by Update with the account's bank
        /// attribute.
        /// </summary>
        private IReference _referenceBankBanks;
        /// <summary>
        /// Created on the first currency balance and reused for all later ones.
        /// </summary>
        private IReference _refCurrency;
        private DateTime _itogiOnDate;
        IServer1C Server1C;
        IEnum _enumTypeAccount;

        #endregion

        #region Конструкторы

        public BankMoneyImport1C()
        {
        }

        #endregion

        #region Методы

        public override void DoQuery(DateTime ItogiOnDate, IServer1C Server1C)
        {
            this.m_ItogiOnDate = ItogiOnDate;

            // Dates after the end of the calculated period are rejected before any objects are
            // created.
            if (DateTime.Compare(this.m_ItogiOnDate, Server1C.EndOfCalculatedPeriodBT()) > 0)
                throw new DateOutRangeCalculatedPeriodException("За выбранный период итоги не рассчитаны!");

            _itogiOnDate = ItogiOnDate;
            this.Server1C = Server1C;
            this._enumTypeAccount = new GALRIRIX.Interop.Application1C.Objects.Enum(Server1C);

            _referenceBankBanks = new Reference(this.Server1C);

            _referenceBankAccounts = Server1C.CreateReference("Справочник.БанковскиеСчета");
            _referenceBankAccounts.SelectItems(false);
            _referenceBankAccounts.UseDate(m_ItogiOnDate, true);

            _itogi = Server1C.CreateBookkeepingTotals();
            _itogi.UseSubconto("БанковскиеСчета");
            // No account filter is passed here, so every account that carries this subconto is
            // part of the result.
            _itogi.DoQuery(m_ItogiOnDate, m_ItogiOnDate);

            _itogi.SelectSubconto(1, "Группа");
        }

        public override IKmItem GetNextKmItem()
        {
            // Whatever is passed, the override always searches _referenceBankAccounts.
            if (!GetNextSubconto(null))
                return null;

            KmItemMoney currentItem = null;
            // A new holder is made for every item, so items returned earlier keep their own
            // requisites even though the field is overwritten.
            _bankAccountRefItem = new BankAccountRefItem();


            _bankAccountRefItem.name = _referenceBankAccounts.Description;
            _bankAccountRefItem.code = _referenceBankAccounts.Code;
            _bankAccountRefItem.Account = _referenceBankAccounts.GetAttrib("Номер").ToString();
            _referenceBankBanks.Update(_referenceBankAccounts.GetAttrib("БанкОрганизации"));

            BankRefItem _bankItem = new BankRefItem();
            _bankItem.name = _referenceBankBanks.Description;
            _bankItem.bik = _referenceBankBanks.Code;
            _bankItem.legaladdress = _referenceBankBanks.GetAttrib("Адрес").ToString();
            _bankItem.phone = _referenceBankBanks.GetAttrib("Телефоны").ToString();
            _bankItem.corr = _referenceBankBanks.GetAttrib("КоррСчет").ToString();

            _bankAccountRefItem.Bank = _bankItem;

            currentItem = new KmItemMoney();
            // For account "123" at bank "Банк" the name is "Остатки на р/с №123 в банке Банк ",
            // with a trailing space.
            currentItem.Name = string.Format("Остатки на р/с №{0} в банке {1} ", _bankAccountRefItem.Account, _bankAccountRefItem.Bank.name);
            _enumTypeAccount.Update(_referenceBankAccounts.GetAttrib("ТипСчета"));
            currentItem.TypeAccount = _enumTypeAccount.Identifier();
            currentItem.MoneyType = MoneyAccountType.BANK;
            currentItem.BankAccount = _bankAccountRefItem;
            currentItem.Comment = "Импортировано из 1С";

            // Accounts are reselected for each bank account, so every item sums only its own
            // balances, starting from 0.
            _itogi.SelectAccounts();
            // Each account adds its balance to PriceBalance.
            while (_itogi.GetAccount())
            {
                // The currency branch is taken only when currencies can be selected and one is
                // returned; otherwise the plain FDB balance is added.
                if (_itogi.SelectCurrencies() && _itogi.GetCurrency())
                {
                    if (_refCurrency == null)
                        _refCurrency = new Reference(Server1C);
                    _refCurrency.Update(_itogi.Currency);

                    // Overwritten on each currency account, so Valuta holds the last currency seen
                    // and stays null when there is none.
                    currentItem.Valuta = _refCurrency.Description;
                    // Both attributes are cast to IReference and read with GetValue at the query
                    // date.
                    double Rate = (double)((IReference)_refCurrency.GetAttrib("Курс")).GetValue(this._itogiOnDate);
                    double Multiplicity = (double)((IReference)_refCurrency.GetAttrib("Кратность")).GetValue(this._itogiOnDate);

                    double balance = _itogi.FDB();
                    // Converted as balance times Rate divided by Multiplicity: 100 with a rate of
                    // 90 and a multiplicity of 1 gives 9000.
                    balance *= Rate;
                    try { balance /= Multiplicity; }
                    catch { };
                    currentItem.PriceBalance += balance;
                }
                else
                    currentItem.PriceBalance += _itogi.FDB();
            }

            return currentItem;
        }

        /// <summary>
        /// Skips subconto entries whose code has no match in the bank-account reference; unlike the
        /// base version, group records are not filtered out.
        /// </summary>
        protected override bool GetNextSubconto(IReference SubcontoReference)
        {
            while (_itogi.GetSubconto(1))
                if (_referenceBankAccounts.FindByCode(_itogi.Subconto().Code, 0))
                    return true;

            return false;
        }

        #endregion
    }

    /// <summary>
    /// Serializable holder for a bank's name, bik, address, phone, correspondent account and code.
    /// </summary>
    [Serializable]
    public class BankRefItem : IBankRefItem
    {
        private string m_name;
        private string m_bik;
        private string m_legaladdress;
        private string m_phone;
        private string m_corr;
        private string m_code;

        public BankRefItem()
        {
        }

        #region IBankRefItem Members
        public string name
        {
            get
            {
                return m_name;
            }
            set
            {
                m_name = value;
            }
        }

        public string bik
        {
            get
            {
                return m_bik;
            }
            set
            {
                m_bik = value;
            }
        }

        public string legaladdress
        {
            get
            {
                return m_legaladdress;
            }
            set
            {
                m_legaladdress = value;
            }
        }

        public string phone
        {
            get
            {
                return m_phone;
            }
            set
            {
                m_phone = value;
            }
        }

        public string corr
        {
            get
            {
                return m_corr;
            }
            set
            {
                m_corr = value;
            }
        }

        public string code
        {
            get
            {
                return m_code;
            }
            set
            {
                m_code = value;
            }
        }
        #endregion
    }
}
