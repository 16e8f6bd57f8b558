// Stand-in for 1C:Enterprise 7.7 (see Application.cs): the bookkeeping totals object. DoQuery adds up
// the infobase's entries up to the period's end by account, by the subconto kind set with
// UseSubconto and by currency; the cursors (subconto values, accounts, currencies) then walk the
// result, and IDB/ICB/FDB/FCB give the opening and closing debit and credit balances there.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace V1CEnterprise
{
    [ComVisible(true)]
    public class BookkeepingTotals
    {
        private class Leg
        {
            public string Account, Subconto, Currency;
            public DateTime Date;
            public double Sum, Amount, CurrencySum;
        }

        private readonly InfoBase _base;
        private string _subcontoKind;
        private DateTime _start, _end;
        private List<Leg> _legs = new List<Leg>();
        private List<string> _subcontos = new List<string>(), _accounts, _currencies;
        private int _subcontoPos = -1, _accountPos = -1, _currencyPos = -1;
        private string _subconto, _account, _currency;

        internal BookkeepingTotals(InfoBase infoBase) { _base = infoBase; }

        public void UseSubconto(object kind) { _subcontoKind = Convert.ToString(kind); }
        public void UseSubconto(object kind, object value, object filterType, object groupTotals) { UseSubconto(kind); }

        public object DoQuery(object start, object end) { return DoQuery(start, end, ""); }

        /// <summary>Accounts are codes separated by commas or semicolons; a code also takes its sub-accounts (60 → 60.1).</summary>
        public object DoQuery(object start, object end, object accounts)
        {
            _start = Convert.ToDateTime(start).Date;
            _end = Convert.ToDateTime(end).Date;
            string[] codes = Convert.ToString(accounts).Split(new[] { ',', ';', ' ' }, StringSplitOptions.RemoveEmptyEntries);
            _legs = new List<Leg>();
            foreach (EntryData e in _base.Entries.Where(x => x.Date.Date <= _end))
            {
                AddLeg(e, e.Debit, e.DebitSubconto, 1d, codes);
                AddLeg(e, e.Credit, e.CreditSubconto, -1d, codes);
            }
            _subcontos = _legs.Where(l => l.Subconto != null && Shown(l.Subconto, null)).Select(l => l.Subconto).Distinct().ToList();
            _subcontoPos = -1;
            _subconto = null;
            _accounts = null;
            return 1d;
        }

        private void AddLeg(EntryData e, string account, string subcontos, double sign, string[] codes)
        {
            if (string.IsNullOrEmpty(account)) return;
            if (codes.Length > 0 && !codes.Any(c => account == c || account.StartsWith(c + ".", StringComparison.Ordinal))) return;
            string subconto = null;
            if (!string.IsNullOrEmpty(_subcontoKind))
            {
                subconto = (subcontos ?? "").Split(';').Select(s => s.Split(new[] { ':' }, 2))
                    .Where(p => p.Length == 2 && p[0] == _subcontoKind).Select(p => p[1]).FirstOrDefault();
                if (subconto == null) return;
            }
            _legs.Add(new Leg
            {
                Account = account, Subconto = subconto, Currency = e.Currency ?? "", Date = e.Date.Date,
                Sum = sign * e.Sum, Amount = sign * e.Amount, CurrencySum = sign * e.CurrencySum
            });
        }

        /// <summary>A row is in the result when it has a balance or a turnover in the period.</summary>
        private bool Shown(string subconto, string account)
        {
            IEnumerable<Leg> legs = _legs.Where(l => l.Subconto == subconto && (account == null || l.Account == account));
            return legs.Any(l => l.Date >= _start) || Math.Abs(legs.Sum(l => l.Sum)) > 0.005 || Math.Abs(legs.Sum(l => l.Amount)) > 0.0005;
        }

        public void SelectSubconto()
        {
            _subcontoPos = -1;
            _subconto = null;
        }

        public void SelectSubconto(object index, object a, object b, object c, object d, object groupMode, object e) { SelectSubconto(); }

        public double GetSubconto()
        {
            if (_subcontoPos + 1 >= _subcontos.Count) return 0d;
            _subconto = _subcontos[++_subcontoPos];
            _accounts = null;
            _account = null;
            return 1d;
        }

        public double GetSubconto(object index) { return GetSubconto(); }

        public object Subconto()
        {
            CatalogData catalog = _base.Catalog(_subcontoKind);
            return new Reference(catalog, catalog.Items.FirstOrDefault(i => i.Code == _subconto));
        }

        private List<string> AccountsHere()
        {
            if (_accounts == null)
                _accounts = _legs.Where(l => l.Subconto == _subconto).Select(l => l.Account).Distinct()
                    .Where(a => Shown(_subconto, a)).OrderBy(a => a, StringComparer.Ordinal).ToList();
            return _accounts;
        }

        public double SelectAccounts()
        {
            _accounts = null;
            _accountPos = -1;
            _account = null;
            return AccountsHere().Count > 0 ? 1d : 0d;
        }

        public double GetAccount()
        {
            List<string> accounts = AccountsHere();
            if (_accountPos + 1 >= accounts.Count) return 0d;
            _account = accounts[++_accountPos];
            _currencies = null;
            _currency = null;
            return 1d;
        }

        /// <summary>Positions on the account with this code in the current subconto value.</summary>
        public double GetAccount(object level, object code)
        {
            string wanted = Convert.ToString(code);
            if (!AccountsHere().Contains(wanted)) return 0d;
            _account = wanted;
            _currencies = null;
            _currency = null;
            return 1d;
        }

        public double SelectCurrencies()
        {
            _currencies = Here().Select(l => l.Currency).Where(c => c != "").Distinct().ToList();
            _currencyPos = -1;
            _currency = null;
            return _currencies.Count > 0 ? 1d : 0d;
        }

        public double GetCurrency()
        {
            if (_currencies == null || _currencyPos + 1 >= _currencies.Count) return 0d;
            _currency = _currencies[++_currencyPos];
            return 1d;
        }

        public object Currency { get { return _currency ?? ""; } }

        public object Account
        {
            get
            {
                AccountData data;
                if (_account == null || !_base.Accounts.TryGetValue(_account, out data))
                    data = new AccountData { Code = _account ?? "", Description = "" };
                return new Account(data);
            }
        }

        private IEnumerable<Leg> Here()
        {
            return _legs.Where(l => l.Subconto == _subconto && (_account == null || l.Account == _account) && (_currency == null || l.Currency == _currency));
        }

        /// <summary>Sum types: S/С the sum (default), A/К the amount, C/В the currency sum.</summary>
        private double Balance(bool closing, object sumType)
        {
            string type = Convert.ToString(sumType ?? "S");
            IEnumerable<Leg> legs = Here().Where(l => closing ? l.Date <= _end : l.Date < _start);
            if (type == "A" || type == "К") return legs.Sum(l => l.Amount);
            if (type == "C" || type == "В") return legs.Sum(l => l.CurrencySum);
            return Math.Round(legs.Sum(l => l.Sum), 2);
        }

        public double IDB() { return Math.Max(Balance(false, null), 0d); }
        public double ICB() { return Math.Max(-Balance(false, null), 0d); }
        public double FDB() { return Math.Max(Balance(true, null), 0d); }
        public double FCB() { return Math.Max(-Balance(true, null), 0d); }
        public double FDB(object sumType) { return Math.Max(Balance(true, sumType), 0d); }
        public double FCB(object sumType) { return Math.Max(-Balance(true, sumType), 0d); }
    }

    /// <summary>An account of the chart of accounts.</summary>
    [ComVisible(true)]
    public class Account
    {
        private readonly AccountData _data;
        internal Account(AccountData data) { _data = data; }

        public string Code { get { return _data.Code; } }
        public string Description { get { return _data.Description; } }
        public object IsCurrency { get { return _data.IsCurrency ? 1d : 0d; } }
        public object IsAmount { get { return _data.IsAmount ? 1d : 0d; } }
    }
}
