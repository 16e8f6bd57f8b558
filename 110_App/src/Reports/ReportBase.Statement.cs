/*
 * Builds the text blocks of a procedure statement: per-code totals checked against a computed
 * base, a summary of debits and credits with line items, overdue and outstanding figures, date and
 * plural phrases, and two fixed footers. BuildDetailedStatement is static and reads everything
 * from the procedure row it gets, while the instance methods read OwnerId and GetPrimaryGuid from
 * the report. BuildSummary depends on SumAmounts for its credit total and on BuildLineItems for
 * its lines. Every fixed piece of text comes from StringTable, and amounts are formatted with
 * CommonHelpers.DoubleToText.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using AmaCore;
using App.Data4;
using App.Resources;
using AppointmentSync;
using CreditorRegistry;
using DataAccess;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Reporting;

namespace Reports
{
    public abstract partial class ReportBase
    {
        /// <summary>
        /// Returns one text block built from the row's IdentifierValue4. Each code whose day total
        /// and computed base are both positive is placed in either the fully covered list or the
        /// partly covered list. This is followed by the B-dated total, the base entries, and two
        /// optional sections for the C-dated and D-dated totals. When withHeader is false, the
        /// header, the covered-code lines and some separators are left out. The amount lines are
        /// always written.
        /// </summary>
        private static string BuildDetailedStatement(ManagerProcedureDataSet.ManagerProcedureRow procedureRow, bool includeExtraCode, bool withHeader)
        {
            StringBuilder _builder = new StringBuilder();
            // Built once and passed to every BalanceCalculator call below, so all of those calls
            // work on the same three fields of the procedure row.
            Assignment tempuser = new Assignment(procedureRow.A, procedureRow.a, procedureRow.B);
            // Codes are checked in the order 1, 2, optionally 10, then 3. That order sets the
            // order of codes in the joined lists and in the base entries.
            List<byte> list = new List<byte> {
                1,
                2
            };
            if (includeExtraCode)
                list.Add(10);
            list.Add(3);
            // Filled in the same order as list, so _sumList[index] always belongs to list[index]
            // in the second loop.
            List<double> _sumList = new List<double>();
            IEnumerator<byte> enumerator = list.GetEnumerator();
            while (enumerator.MoveNext())
            {
                byte code = enumerator.Current;
                _sumList.Add(AmountQueries.GetTotalAmountForDay(procedureRow.IdentifierValue4, code, TimeSource.GetTimestamp()));
            }
            enumerator.Dispose();
            if (withHeader)
            {
                _builder.Append(StringTable.buQ());
                _builder.Append(StringTable.buq());
            }
            // Loaded once and passed to every amount and balance calculation below, so they all
            // use the same set.
            IEnumerable<CashFlow> codeList = CashFlow.A(DbConnectionManager.Connection, procedureRow.IdentifierValue4);
            string fullCodes = string.Empty;
            string partialCodes = string.Empty;
            List<string> _taxBaseList = new List<string>();
            for (int index = 0; index <= list.Count - 1; index = checked(index + 1))
            {
                byte code = list[index];
                // A code with no positive day total is skipped before any balance work is done, so
                // it appears in neither list.
                if (_sumList[index] <= 0.0)
                {
                    continue;
                }
                IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> _deductsList = ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, code, (byte)0, DateTime.Now, false));
                double _taxBaseValue = BalanceCalculator.CalculateTotalAmount(tempuser, code, (byte)0, DateTime.Now, _deductsList, codeList);
                if (_taxBaseValue <= 0.0)
                {
                    continue;
                }
                // A gap under 0.01 counts as fully covered. For example, a total of 100 with a
                // base of 99.995 leaves 0.005 and goes to fullCodes. A base of 60 leaves 40 and
                // goes to partialCodes.
                if (_sumList[index] - _taxBaseValue < 0.01)
                {
                    // The separator is added only when the list already has text, so one code
                    // gives "1" and two codes give "1", the separator, then "2".
                    fullCodes = (!(Operators.CompareString(fullCodes, string.Empty, TextCompare: false) == 0) ? fullCodes + StringTable.LocalText487() + code.ToString() : fullCodes + code.ToString());
                }
                else
                {
                    partialCodes = (!(Operators.CompareString(partialCodes, string.Empty, TextCompare: false) == 0) ? partialCodes + StringTable.LocalText487() + code.ToString() : partialCodes + code.ToString());
                }
                string _codeOKND = code.ToString();
                // The two replacements run one after the other, so the second check sees the value
                // the first one may have produced. Swapping them changes which label ends up in
                // the entry.
                if (includeExtraCode)
                {
                    if (Operators.CompareString(_codeOKND, StringTable.ra(), TextCompare: false) == 0)
                    {
                        _codeOKND = StringTable.rA();
                    }
                    if (Operators.CompareString(_codeOKND, StringTable.aWK(), TextCompare: false) == 0)
                    {
                        _codeOKND = StringTable.ra();
                    }
                }
                // Each entry holds the formatted base followed by the possibly replaced code
                // label, and the entries are joined after the DR total.
                _taxBaseList.Add(string.Format(StringTable.buR(), CommonHelpers.DoubleToText(_taxBaseValue), _codeOKND));
            }
            if (!string.IsNullOrEmpty(fullCodes))
            {
                if (withHeader)
                {
                    _builder.AppendFormat(StringTable.bur(), fullCodes);
                }
            }
            if (!string.IsNullOrEmpty(partialCodes))
            {
                if (withHeader)
                {
                    _builder.AppendFormat(StringTable.buS(), partialCodes);
                }
            }
            // This total is written whether or not withHeader is set.
            double _DR_TOTAL_VALUE = Convert.ToDouble(DataSetLoader2.GetSumAtDateB(procedureRow.IdentifierValue4, TimeSource.GetTimestamp()));
            if (withHeader)
            {
                _builder.Append(StringTable.BJ()).Append(StringTable.CachedString745()).Append(StringTable.CachedString745());
            }
            _builder.AppendFormat(StringTable.bus(), CommonHelpers.DoubleToText(_DR_TOTAL_VALUE));
            if (_taxBaseList.Count > 0)
            {
                _builder.Append(StringTable.buT());
                var lastIndex = _taxBaseList.Count - 1;
                // The separator goes between entries and BJ goes after the last one. With three
                // entries the output is e1, sep, e2, sep, e3, BJ.
                for (var index = 0; index <= lastIndex; index = checked(index + 1))
                {
                    _builder.Append(_taxBaseList[index]);
                    _builder.Append(RuntimeHelpers.GetObjectValue(Interaction.IIf(index == checked(_taxBaseList.Count - 1), StringTable.BJ(), StringTable.LocalText487())));
                }
            }
            double _RD_TOTAL_VALUE = Convert.ToDouble(DataSetLoader2.GetSumAtDateC(procedureRow.IdentifierValue4, TimeSource.GetTimestamp()));
            // The whole section is skipped when the C-dated total is zero or negative.
            if (_RD_TOTAL_VALUE > 0.0)
            {
                if (withHeader)
                {
                    _builder.Append(StringTable.CachedString745());
                }
                _builder.Append(StringTable.CachedString745());
                _builder.AppendFormat(StringTable.but(), CommonHelpers.DoubleToText(_RD_TOTAL_VALUE));
                List<CreditorRegistryDataSet.CreditorRegistryRow> _deductsList2 = new List<CreditorRegistryDataSet.CreditorRegistryRow>();
                // Rows for codes 41 to 44 are gathered into one list with linked entries removed,
                // so their balances add up to a single figure.
                _deductsList2.AddRange(ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, 41, (byte)0, DateTime.Now, false)));
                _deductsList2.AddRange(ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, 42, (byte)0, DateTime.Now, false)));
                _deductsList2.AddRange(ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, 43, (byte)0, DateTime.Now, false)));
                _deductsList2.AddRange(ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, 44, (byte)0, DateTime.Now, false)));
                double _childDeductsValue = 0.0;
                using (var enumerator2 = _deductsList2.GetEnumerator())
                {
                    while (enumerator2.MoveNext())
                    {
                        CreditorRegistryDataSet.CreditorRegistryRow _childDeduct = enumerator2.Current;
                        // Each balance is taken at DateTime.MaxValue, so every recorded movement
                        // counts, whatever its date.
                        _childDeductsValue += Convert.ToDouble(BalanceCalculator.GetBalanceAt(_childDeduct.Identifier, DateTime.MaxValue, codeList));
                    }
                }
                // A sum of zero or less writes no line, even though the section heading is already
                // written.
                if (_childDeductsValue > 0.0)
                {
                    _builder.AppendFormat(StringTable.buU(), CommonHelpers.DoubleToText(_childDeductsValue));
                }
            }
            double _DV_TOTAL_VALUE = Convert.ToDouble(DataSetLoader2.GetSumAtDateD(procedureRow.IdentifierValue4, TimeSource.GetTimestamp()));
            if (_DV_TOTAL_VALUE > 0.0)
            {
                if (withHeader)
                {
                    _builder.Append(StringTable.CachedString745());
                }
                _builder.Append(StringTable.CachedString745());
                _builder.AppendFormat(StringTable.buu(), CommonHelpers.DoubleToText(_DV_TOTAL_VALUE));
                IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow> _deductsList3 = ReportBuilder.ExcludeLinks((IEnumerable<CreditorRegistryDataSet.CreditorRegistryRow>)BalanceCalculator.FilterItemsByDate(tempuser, 50, (byte)0, DateTime.Now, false));
                // Code 50 uses the same base calculation as the main loop. Its line is written
                // only when the result is positive.
                double _DV_TOTAL_VALUE2 = BalanceCalculator.CalculateTotalAmount(tempuser, 50, (byte)0, DateTime.Now, _deductsList3, codeList);
                if (_DV_TOTAL_VALUE2 > 0.0)
                {
                    _builder.AppendFormat(StringTable.buU(), CommonHelpers.DoubleToText(_DV_TOTAL_VALUE2));
                }
            }
            return _builder.ToString();
        }

        /// <summary>
        /// Returns the summary text, which holds the record count with a plural word, a name, the
        /// debit total and, when records exist, the credit total with its line items. When
        /// includeExtraTypes is set, types 10 and 100 are added to type 3 in every count, total and
        /// listing. useGenitiveName picks which of two month strings and which of two name getters
        /// is used.
        /// </summary>
        private string BuildSummary(bool includeExtraTypes, bool useGenitiveName)
        {
            StringBuilder _builder = new StringBuilder();
            // The checked additions throw OverflowException if the combined count goes past the
            // int range.
            int _valuesValue = AmountQueries.GetTotalCountByType(this.OwnerId, 3);
            if (includeExtraTypes)
            {
                _valuesValue = checked(_valuesValue + AmountQueries.GetTotalCountByType(this.OwnerId, 10));
                _valuesValue = checked(_valuesValue + AmountQueries.GetTotalCountByType(this.OwnerId, 100));
            }
            string _locMonths = Conversions.ToString(Interaction.IIf(useGenitiveName, StringTable.buV(), StringTable.buv()));
            _builder.AppendFormat(StringTable.buW(), _locMonths);
            // SelectPluralForm picks one of three word forms to match _valuesValue.
            _builder.AppendFormat(StringTable.buw(), _valuesValue, TextUtils.SelectPluralForm(_valuesValue, StringTable.LocalText534(), StringTable.LocalText535(), StringTable.LocalText536()));
            string _locDecls = Conversions.ToString(Interaction.IIf(useGenitiveName, this.GetFullNameGenitive(), this.GetFirstItemName()));
            _builder.AppendFormat(StringTable.buX(), _locDecls);
            _builder.Append(StringTable.CachedString745());
            // Each debit part is a day amount minus a ledger amount for the same type, both taken
            // at the current timestamp. For type 100 the day amount comes from
            // GetTotalAmountForDate, not from GetTotalAmountForDay.
            double _totalDebet = AmountQueries.GetTotalAmountForDay(this.OwnerId, 3, TimeSource.GetTimestamp()) - LedgerRepository.GetAmountByCode(this.OwnerId, 3, TimeSource.GetTimestamp());
            if (includeExtraTypes)
            {
                _totalDebet += AmountQueries.GetTotalAmountForDay(this.OwnerId, 10, TimeSource.GetTimestamp()) - LedgerRepository.GetAmountByCode(this.OwnerId, 10, TimeSource.GetTimestamp());
                _totalDebet += AmountQueries.GetTotalAmountForDate(this.OwnerId, TimeSource.GetTimestamp()) - LedgerRepository.GetAmountByCode(this.OwnerId, 100, TimeSource.GetTimestamp());
            }
            // The same suffix string is written after the debit line and is passed to every
            // line-item call.
            string _headerString = StringTable.bux();
            _builder.Append(StringTable.buY());
            _builder.AppendFormat(StringTable.buy(), CommonHelpers.DoubleToText(_totalDebet));
            _builder.Append(_headerString);
            CreditorRegistryDataSet _userOper = DataSetLoader2.LoadWithItems(this.OwnerId, 3);
            int _countRecords = _userOper.A.am;
            double _totalCredit = this.SumAmounts(_userOper);
            // These start out as empty datasets, so they are never null. They are filled only when
            // includeExtraTypes is set, and only then are they used.
            CreditorRegistryDataSet _penOper = new CreditorRegistryDataSet();
            CreditorRegistryDataSet _fssOper = new CreditorRegistryDataSet();
            if (includeExtraTypes)
            {
                _penOper = DataSetLoader2.LoadWithItems(this.OwnerId, 10);
                _fssOper = DataSetLoader2.LoadWithItems(this.OwnerId, 100);
                _countRecords = checked(_countRecords + (_penOper.A.am + _fssOper.A.am));
                _totalCredit += this.SumAmounts(_penOper) + this.SumAmounts(_fssOper);
            }
            // When _countRecords is zero, only BJ is written, with no credit line and no items.
            if (_countRecords > 0)
            {
                _builder.Append(StringTable.buZ());
                _builder.AppendFormat(StringTable.buz(), CommonHelpers.DoubleToText(_totalCredit), _headerString);
                if (includeExtraTypes)
                {
                    // Items for types 10 and 100 are written before the type 3 items.
                    _builder.Append(this.BuildLineItems(_penOper, _headerString));
                    _builder.Append(this.BuildLineItems(_fssOper, _headerString));
                }
                _builder.Append(this.BuildLineItems(_userOper, _headerString));
            }
            else
            {
                _builder.Append(StringTable.BJ());
            }
            return _builder.ToString();
        }

        /// <summary>
        /// Returns one formatted line per item in dataSet, each with suffix appended. The first
        /// part covers rows that pass IsCompleted. Their payment text comes from the contact record
        /// matched through CreditorId, and the amount comes from the row's Fee2. The second part
        /// runs only when some row is IsIncomplete. It groups the IsOpen rows by SupplierId, which
        /// joins their Status texts into one line.
        /// </summary>
        private string BuildLineItems(CreditorRegistryDataSet dataSet, string suffix)
        {
            StringBuilder _builder = new StringBuilder();
            List<CreditorRegistryDataSet.CreditorRegistryRow> _records = dataSet.a.Where(DelegateCache.Instance.IsCompleted).ToList();
            Dictionary<Guid, StatementLine> _postingInfo = new Dictionary<Guid, StatementLine>();
            NameFilter transferFilter = null;
            foreach (CreditorRegistryDataSet.CreditorRegistryRow _record in _records)
            {
                // Each new filter is built from the one before it. TransferId is then set to the
                // current row's creditor before the lookup.
                transferFilter = new NameFilter(transferFilter);
                transferFilter.TransferId = _record.CreditorId;
                // First throws InvalidOperationException if no row in dataSet.A matches. After
                // that, only the first row of the loaded contact set is used.
                BankContactCollection.ContactRow _posting = AddressRepository.LoadByKey(((IEnumerable<CreditorRegistryDataSet.CreditorRow>)dataSet.A).First(transferFilter.MatchesTransferId).a, (IDbTransaction)null, (IDbConnection)null).A[0];
                string _purposePayment;
                // x is used only when Bv() is false and x has text. Otherwise h is used.
                if (_posting.Bv() || string.IsNullOrEmpty(_posting.x))
                {
                    _purposePayment = _posting.h;
                }
                else
                {
                    _purposePayment = _posting.x;
                }
                // Dictionary.Add throws ArgumentException if two completed rows share the same
                // Identifier.
                _postingInfo.Add(_record.Identifier, new StatementLine(_purposePayment, Convert.ToDouble(_record.Fee2)));
            }
            foreach (StatementLine value in _postingInfo.Values)
            {
                _builder.Append(StringTable.CachedString745());
                _builder.AppendFormat(StringTable.bVA(), value.A(), CommonHelpers.DoubleToText(value.a()), suffix);
                _builder.Append(StringTable.bVa());
            }
            if (dataSet.a.Any(DelegateCache.Instance.IsIncomplete))
            {
                List<CreditorRegistryDataSet.CreditorRegistryRow> _target = dataSet.a.Where(DelegateCache.Instance.IsOpen).ToList();
                Dictionary<Guid, StatementLine> _source = new Dictionary<Guid, StatementLine>();
                DebtorFilter keyFilter = null;
                foreach (CreditorRegistryDataSet.CreditorRegistryRow _curRecord in _target)
                {
                    keyFilter = new DebtorFilter(keyFilter);
                    Guid _postId = _curRecord.SupplierId;
                    keyFilter.TransferKey = _curRecord.CreditorId;
                    string _itemCredit = ((IEnumerable<CreditorRegistryDataSet.CreditorRow>)dataSet.A).First(keyFilter.MatchesTransferKey).Status;
                    // Rows with the same SupplierId share one line. Their Status texts are joined
                    // with the separator, and the amount stays the Fee2 of the first row. For
                    // example, two rows with fees 50 and 70 give one line with 50.
                    if (_source.ContainsKey(_postId))
                    {
                        StatementLine _itemInfo = _source[_postId];
                        _itemInfo.A(_itemInfo.A() + StringTable.LocalText487() + _itemCredit);
                    }
                    else
                    {
                        _source.Add(_postId, new StatementLine(_itemCredit, Convert.ToDouble(_curRecord.Fee2)));
                    }
                }
                foreach (StatementLine value2 in _source.Values)
                {
                    _builder.Append(StringTable.CachedString745());
                    _builder.AppendFormat(StringTable.bVA(), value2.A(), CommonHelpers.DoubleToText(value2.a()), suffix);
                    _builder.Append(StringTable.bVa());
                }
            }
            return _builder.ToString();
        }

        /// <summary>
        /// Returns the credit total of dataSet. It adds GetTotal over the IsClosed rows and, when
        /// any row is IsUnfinished, also adds Fee2 from the IsUnresolved rows, once for each
        /// SupplierId. For example, with closed totals of 100 and 40 and three unresolved rows
        /// A(30), A(30) and B(20), the result is 140 + 30 + 20 = 190. This is the same
        /// first-row-per-supplier rule that BuildLineItems uses for its grouped lines.
        /// </summary>
        private double SumAmounts(CreditorRegistryDataSet dataSet)
        {
            double _result = Convert.ToDouble(dataSet.a.Where(DelegateCache.Instance.IsClosed).Sum(new Func<CreditorRegistryDataSet.CreditorRegistryRow, decimal>(DelegateCache.Instance.GetTotal)));
            List<CreditorRegistryDataSet.CreditorRegistryRow> _records;
            if (dataSet.a.Any(DelegateCache.Instance.IsUnfinished))
            {
                _records = dataSet.a.Where(DelegateCache.Instance.IsUnresolved).ToList();
                List<Guid> _countedPostings = new List<Guid>();
                foreach (CreditorRegistryDataSet.CreditorRegistryRow _record6 in _records)
                {
                    Guid _postId = _record6.SupplierId;
                    if (!_countedPostings.Contains(_postId))
                    {
                        _countedPostings.Add(_postId);
                        _result += Convert.ToDouble(_record6.Fee2);
                    }
                }
            }
            return _result;
        }

        /// <summary>
        /// Returns -1 when no count can be found. For the four ownership types listed it counts up
        /// to now. For any other type it counts up to the first Stage0 row's B value, and only when
        /// the check on A.m passes.
        /// </summary>
        private int GetOverdueDays()
        {
            int _diffYears = -1;
            if (this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary) || this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.d) || this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e) || this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
            {
                DateTime _BWDate = DateTime.Now;
                // The checked cast throws OverflowException if the count does not fit in an int.
                _diffYears = checked((int)DataSetLoader2.GetCountAt(this.OwnerId, _BWDate));
            }
            else
            {
                DataSync.t _laborSpec = BulletinRepository.FetchByOwnerAndType(this.OwnerId, ProcedureStage.Stage0);
                if (_laborSpec.A.m > 0)
                {
                    DataSync.t.CreditorMeetingRow _row = _laborSpec.A[0];
                    _diffYears = checked((int)DataSetLoader2.GetCountAt(this.OwnerId, _row.B));
                }
            }
            return _diffYears;
        }

        /// <summary>
        /// Returns -1.0 for any ownership type other than C, E or D. It also returns -1.0 for C or
        /// E when the Stage0 check fails. For C and E the sum is taken at the first Stage0 row's B
        /// value, and for D it is taken at the current time.
        /// </summary>
        private double GetAmountOutstanding()
        {
            double _diffTime = -1.0;
            if (this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C) || this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E))
            {
                DataSync.t _laborSpec = BulletinRepository.FetchByOwnerAndType(this.OwnerId, ProcedureStage.Stage0);
                if (_laborSpec.A.m > 0)
                {
                    DataSync.t.CreditorMeetingRow _row = _laborSpec.A[0];
                    _diffTime = Convert.ToDouble(DataSetLoader2.GetSumAtDateB(this.OwnerId, _row.B));
                }
            }
            else if (this.GetPrimaryGuid() == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.D))
            {
                _diffTime = Convert.ToDouble(DataSetLoader2.GetSumAtDateB(this.OwnerId, DateTime.Now));
            }
            return _diffTime;
        }

        /// <summary>
        /// Returns a due-date phrase taken from the owner's action record. The record type depends
        /// on the ownership type: E uses the first type, e uses the zero type, and every other type
        /// uses the second. The phrase is the short date, unless G() is true, followed by the
        /// record's B text after a separator. When both are missing and the type is C, it falls
        /// back to a plural phrase built from days.
        /// </summary>
        private string FormatDueDate(int days)
        {
            // new Guid throws FormatException if any of these strings is not a valid GUID.
            Guid _bwZeroTypeId = new Guid(StringTable.bVB());
            Guid _bwFirstTypeId = new Guid(StringTable.bVb());
            Guid _bwSecondTypeId = new Guid(StringTable.bVC());
            string _result = string.Empty;
            Guid _typeId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E);
            if (_typeId.Equals(this.GetPrimaryGuid()))
            {
                _bwSecondTypeId = _bwFirstTypeId;
            }
            else
            {
                _typeId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e);
                if (_typeId.Equals(this.GetPrimaryGuid()))
                {
                    _bwSecondTypeId = _bwZeroTypeId;
                }
            }
            // Only the first row of the result is used.
            DataSync.ReportDataSet.ReportItemRow restAddInfo = ActionRepository.FindAction(this.OwnerId, _bwSecondTypeId, null).A[0];
            if (!restAddInfo.G())
            {
                // ToShortDateString uses the current culture, so the date format depends on the
                // machine's settings.
                _result = restAddInfo.C.ToShortDateString();
            }
            if (!string.IsNullOrEmpty(restAddInfo.B))
            {
                if (!string.IsNullOrEmpty(_result))
                {
                    // The separator is added only when a date is already there, so a lone B text
                    // has nothing in front of it.
                    _result += StringTable.d();
                }
                _result += restAddInfo.B;
                TextUtils.RemoveControlCharacters(ref _result);
            }
            if (string.IsNullOrEmpty(_result))
            {
                _typeId = RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C);
                if (_typeId.Equals(this.GetPrimaryGuid()))
                {
                    // days is placed into whichever of three forms SelectPluralForm picks. Any
                    // other ownership type gets an empty string here.
                    _result = string.Format(TextUtils.SelectPluralForm(days, new string[] { StringTable.bVc(), StringTable.bVD(), StringTable.bVd() }), days);
                }
            }
            return _result;
        }

        /// <summary>
        /// Builds a phrase with three number slots. Each count is either replaced by a fixed text
        /// when empty, or written out followed by a suffix picked from its value. A remainder from
        /// 11 to 20 after dividing by 100 comes first. Then a last digit of 2 to 4, then a last
        /// digit of 1, and anything else gets the default suffix. For example, 12 takes the teen
        /// branch, 21 takes the 1 branch, 23 takes the 2-4 branch and 25 takes the default. The
        /// linking text before the third slot depends on whether the ownership type is Primary.
        /// </summary>
        private string FormatPluralPhrase(string firstCount, string secondCount, string thirdCount)
        {
            string _result = StringTable.bVE();
            if (string.IsNullOrEmpty(firstCount))
            {
                _result += StringTable.bVe();
            }
            else
            {
                _result = _result + firstCount;
                // Conversions.ToInteger throws if the count text is not numeric. A value of 20
                // lands in the teen branch, which uses the same suffix as the default branch.
                if (Conversions.ToInteger(firstCount) % 100 >= 11 & Conversions.ToInteger(firstCount) % 100 <= 20)
                {
                    _result += StringTable.bVF();
                }
                else if (Conversions.ToInteger(firstCount) % 10 >= 2 && Conversions.ToInteger(firstCount) % 10 <= 4)
                {
                    _result += StringTable.bVf();
                }
                else if (Conversions.ToInteger(firstCount) % 10 == 1)
                {
                    _result += StringTable.bVG();
                }
                else
                {
                    _result += StringTable.bVF();
                }
            }
            _result += StringTable.bVg();
            if (string.IsNullOrEmpty(secondCount))
            {
                _result += StringTable.bVH();
            }
            else
            {
                _result = _result + secondCount;
                if (Conversions.ToInteger(secondCount) % 100 >= 11 & Conversions.ToInteger(secondCount) % 100 <= 20)
                {
                    _result += StringTable.bVh();
                }
                else if (Conversions.ToInteger(secondCount) % 10 >= 2 && Conversions.ToInteger(secondCount) % 10 <= 4)
                {
                    _result += StringTable.bVI();
                }
                else if (Conversions.ToInteger(secondCount) % 10 == 1)
                {
                    _result += StringTable.bVi();
                }
                else
                {
                    _result += StringTable.bVh();
                }
            }
            // Any type other than Primary gets bVJ, and Primary gets Vj.
            if (!RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary).Equals(this.GetPrimaryGuid()))
            {
                _result += StringTable.bVJ();
            }
            else
            {
                _result += StringTable.Vj();
            }
            _result += StringTable.bVj();
            if (string.IsNullOrEmpty(thirdCount))
            {
                _result += StringTable.bVK();
            }
            else
            {
                _result = _result + thirdCount;
                if (Conversions.ToInteger(thirdCount) % 100 >= 11 & Conversions.ToInteger(thirdCount) % 100 <= 20)
                {
                    _result += StringTable.bVk();
                }
                else if (Conversions.ToInteger(thirdCount) % 10 >= 2 && Conversions.ToInteger(thirdCount) % 10 <= 4)
                {
                    _result += StringTable.bVL();
                }
                else if (Conversions.ToInteger(thirdCount) % 10 == 1)
                {
                    _result += StringTable.bVl();
                }
                else
                {
                    _result += StringTable.bVk();
                }
            }
            return _result;
        }

        /// <summary>
        /// Returns a fixed footer made of StringTable texts in a set order. Two values are placed
        /// between prefix and suffix strings.
        /// </summary>
        public string BuildFooter()
        {
            StringBuilder _builder = new StringBuilder();
            // Each piece goes through AppendFormat, so braces in these texts are read as format
            // syntax even though no arguments are passed.
            _builder.AppendFormat(StringTable.bVM());
            _builder.AppendFormat(StringTable.bVm());
            _builder.AppendFormat(StringTable.bVN());
            _builder.AppendFormat(StringTable.bVn());
            _builder.AppendFormat(StringTable.bVO());
            _builder.AppendFormat(StringTable.bVo());
            string _sNumCh = StringTable.aOQ();
            _builder.AppendFormat(StringTable.bpr() + _sNumCh + StringTable.bpS());
            string _sNum = StringTable.bVP();
            _builder.AppendFormat(StringTable.bps() + _sNum + StringTable.bpT());
            return _builder.ToString();
        }

        /// <summary>
        /// Same layout as BuildFooter but with a different set of texts. An extra fixed line sits
        /// between its two inserted values.
        /// </summary>
        public string BuildAlternateFooter()
        {
            StringBuilder _builder = new StringBuilder();
            _builder.AppendFormat(StringTable.bVp());
            _builder.AppendFormat(StringTable.bVQ());
            _builder.AppendFormat(StringTable.bVq());
            _builder.AppendFormat(StringTable.bVR());
            _builder.AppendFormat(StringTable.bVr());
            _builder.AppendFormat(StringTable.bVS());
            string _sNumCh = StringTable.aOQ();
            _builder.AppendFormat(StringTable.bVs() + _sNumCh + StringTable.bVT());
            _builder.AppendFormat(StringTable.bVt());
            string _sNum = StringTable.bVP();
            _builder.AppendFormat(StringTable.bVU() + _sNum + StringTable.bVu());
            return _builder.ToString();
        }
    }
}
