// Stand-in for 1C:Enterprise 7.7 (see Application.cs): the operation object ("Операция") over the
// infobase's entries. The stand-in keeps one entry per operation: SelectOpers picks the entries of a
// period in date order, GetOper moves to the next one, SelectEntries/GetEntry walk its single entry;
// Debit and Credit give the entry's accounts.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;

namespace V1CEnterprise
{
    [ComVisible(true)]
    public class Operation
    {
        private readonly InfoBase _base;
        private List<EntryData> _selected = new List<EntryData>();
        private int _pos = -1;
        private bool _entryRead = true;

        internal Operation(InfoBase infoBase) { _base = infoBase; }

        private EntryData Current { get { return _pos >= 0 && _pos < _selected.Count ? _selected[_pos] : null; } }

        public double SelectOpers(object start, object end)
        {
            DateTime from = Convert.ToDateTime(start).Date, to = Convert.ToDateTime(end).Date;
            _selected = _base.Entries.Where(e => e.Date.Date >= from && e.Date.Date <= to).OrderBy(e => e.Date).ToList();
            _pos = -1;
            return _selected.Count > 0 ? 1d : 0d;
        }

        public double GetOper()
        {
            if (_pos + 1 >= _selected.Count) return 0d;
            _pos++;
            _entryRead = true;
            return 1d;
        }

        public double SelectEntries() { _entryRead = Current == null; return Current == null ? 0d : 1d; }

        public double GetEntry()
        {
            if (_entryRead) return 0d;
            _entryRead = true;
            return 1d;
        }

        public object OperDate { get { return Current == null ? InfoBase.EmptyDate : Current.Date; } }
        public object Sum { get { return Current == null ? 0d : Current.Sum; } }
        public object Description { get { return Current == null ? "" : Current.Description; } }
        public object Debit { get { return new EntrySide(_base, Current == null ? "" : Current.Debit); } }
        public object Credit { get { return new EntrySide(_base, Current == null ? "" : Current.Credit); } }
    }

    /// <summary>The debit or credit side of an entry: its account.</summary>
    [ComVisible(true)]
    public class EntrySide
    {
        private readonly InfoBase _base;
        private readonly string _code;
        internal EntrySide(InfoBase infoBase, string code) { _base = infoBase; _code = code ?? ""; }

        public object Account
        {
            get
            {
                AccountData data;
                if (!_base.Accounts.TryGetValue(_code, out data))
                    data = new AccountData { Code = _code, Description = "" };
                return new Account(data);
            }
        }
    }
}
