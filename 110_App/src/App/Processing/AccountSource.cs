/*
 * Recognises two fixed-layout report sheets and turns their data rows into records. Each
 * ReportBuilderBase subclass checks in IsActive whether the source holds its marker text, finds a
 * header row in FindRow, and in CreateCursor returns a builder whose Next reads one row by fixed
 * column numbers. AccountSource also stores in FindRow which of three layouts matched, and
 * AccountEntryBuilder reads it back through Validate, so FindRow must run before Next. A missing
 * key raises ImportException in both builders, and a missing amount does so for account rows;
 * other gaps are written into the note.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using App.Access;
using App.Adapters2;
using App.Csv;
using App.Resources;
using log4net;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Processing
{
    [ComVisible(true)]
    public class AccountSource : ReportBuilderBase
    {
        /// <summary>
        /// Column layout of the last matched header row; values start at 1.
        /// </summary>
        public enum AccountKind
        {
            Opening = 1,
            Debit = 2,
            Credit = 3
        }

        private const string FormCode = "0317004";

        /// <summary>
        /// Starts as Opening and is overwritten by each match FindRow finds; read back through
        /// Validate.
        /// </summary>
        private AccountKind kind;

        /// <summary>
        /// Despite its name, this only returns the kind left by the last FindRow call.
        /// </summary>
        public AccountKind Validate()
        {
            return kind;
        }

        public AccountSource(SessionContext context)
            : base(context)
        {
            kind = AccountKind.Opening;
            log = LogManager.GetLogger(typeof(AccountSource));
        }

        public override bool IsActive()
        {
            // base. is needed here: without it the call would bind to this class's Validate, which
            // just returns the kind.
            base.Validate();
            // Scans 4 by 31 cells, first argument 5 to 8 and second 5 to 35, for text equal to
            // this report's name, and stops at the first hit.
            for (int sheet = 5; sheet <= 8; sheet++)
            {
                for (int column = 5; column <= 35; column++)
                {
                    if (StringTable.GetString23473().CompareTo(Source().A(sheet, column)) == 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        protected override IViewContext CreateCursor()
        {
            if (currentRow == null)
            {
                return null;
            }
            // CompareString with false compares text exactly, case included, and treats null like
            // an empty string.
            bool isAccountForm = Operators.CompareString(source.A(currentRow.C, currentRow.B, 1), StringTable.aGo(), false) == 0;
            // The cell is logged for every current row, before the match is tested.
            log.Info(source.A(currentRow.C, currentRow.B, 1));
            if (isAccountForm)
            {
                return new AccountEntryBuilder(this);
            }
            return null;
        }

        public override string ReportName()
        {
            return StringTable.GetString23473();
        }

        protected override IRow FindRow(int sheet)
        {
            int count = Source().d();
            for (int row = 1; row <= count; row++)
            {
                // A row is a header candidate only with the expected text in columns 1 and 2; the
                // layout tests then look at columns 6 and 13, 7 and 14, or 20 alone.
                bool isAccountRow = Operators.CompareString(Source().A(sheet, row, 1), StringTable.aGo(), false) == 0 && Operators.CompareString(Source().A(sheet, row, 2), StringTable.Bpa(), false) == 0;
                bool isOpening = isAccountRow && Operators.CompareString(Source().A(sheet, row, 6), StringTable.Bpn(), false) == 0 && Operators.CompareString(Source().A(sheet, row, 13), StringTable.aWP(), false) == 0;
                // The tests run in order and each match overwrites kind, so a row passing both the
                // opening and the credit test leaves kind as Credit.
                if (isOpening)
                {
                    kind = AccountKind.Opening;
                }
                bool isDebit = isAccountRow && Operators.CompareString(Source().A(sheet, row, 7), StringTable.Bpn(), false) == 0 && Operators.CompareString(Source().A(sheet, row, 14), StringTable.aWP(), false) == 0;
                if (isDebit)
                {
                    kind = AccountKind.Debit;
                }
                bool isCredit = isAccountRow && Operators.CompareString(Source().A(sheet, row, 20), StringTable.aWP(), false) == 0;
                if (isCredit)
                {
                    kind = AccountKind.Credit;
                }
                ValueBlock block = (ValueBlock)Source().c()[sheet];
                // The first qualifying row of the sheet's block is returned, and kind then holds
                // that row's layout.
                if (isOpening || isDebit || isCredit)
                {
                    return (IRow)block.a[row, 1];
                }
            }
            // With no header row, kind keeps its previous value.
            return null;
        }
    }

    [ComVisible(true)]
    public class AccountEntryBuilder : RowCursorBase
    {
        public AccountEntryBuilder(ImportStrategy strategy)
            : base(strategy)
        {
            log = LogManager.GetLogger(typeof(AccountEntryBuilder));
        }

        public override IRecordSource Next()
        {
            // checked makes an overflow of rowIndex throw instead of wrapping.
            checked
            {
                rowIndex++;
                // A skipped row yields null without reading any value.
                if (IsRowSkipped(Window().b().C, Width(), 1))
                {
                    return null;
                }
                StringBuilder stringBuilder = new StringBuilder();
                stringBuilder.AppendFormat(StringTable.GetString23465(), Path.GetFileName(Source().C()));
                Document2 entry = new Document2();
                string amountText = string.Empty;
                string valueText = string.Empty;
                string quantityText = string.Empty;
                // Columns per kind, Opening/Debit/Credit: key 3/4/5, comment via Remove 5/7/9,
                // parent via Path 8/9/13, quantity 10/11/16, value 11/12/17, amount 13/14/20.
                switch (((AccountSource)report).Validate())
                {
                    case AccountSource.AccountKind.Opening:
                        entry.Exists(Source().A(Width(), 3));
                        entry.Remove(Source().A(Width(), 5));
                        entry.Path(Source().A(Width(), 8));
                        quantityText = Source().A(Width(), 10);
                        valueText = Source().A(Width(), 11);
                        amountText = Source().A(Width(), 13);
                        break;
                    case AccountSource.AccountKind.Debit:
                        entry.Exists(Source().A(Width(), 4));
                        entry.Remove(Source().A(Width(), 7));
                        entry.Path(Source().A(Width(), 9));
                        quantityText = Source().A(Width(), 11);
                        valueText = Source().A(Width(), 12);
                        amountText = Source().A(Width(), 14);
                        break;
                    case AccountSource.AccountKind.Credit:
                        entry.Exists(Source().A(Width(), 5));
                        entry.Remove(Source().A(Width(), 9));
                        entry.Path(Source().A(Width(), 13));
                        quantityText = Source().A(Width(), 16);
                        valueText = Source().A(Width(), 17);
                        amountText = Source().A(Width(), 20);
                        break;
                }
                // An empty key aborts the row with ImportException; its detail text tells it apart
                // from the missing-amount case below.
                if (entry.GetInstance().Length == 0)
                {
                    throw new ImportException(StringTable.GetString23469(), null, StringTable.Bey());
                }
                // Quantity and value are optional: empty text leaves them at 0.
                if (quantityText.Length > 0)
                {
                    entry.Quantity(ParseAmount(quantityText));
                }
                if (valueText.Length > 0)
                {
                    entry.Value(ParseAmount(valueText));
                }
                if (amountText.Length > 0)
                {
                    entry.Amount(ParseAmount(amountText));
                }
                else
                {
                    throw new ImportException(StringTable.GetString23469(), null, StringTable.GetString23471());
                }
                entry.Note(stringBuilder.ToString());
                return entry;
            }
        }
    }

    [ComVisible(true)]
    public class PeriodSource : ReportBuilderBase
    {
        private const string FormCode = "0317001";

        /// <summary>
        /// The parameterless constructor is private and passes null as the session context.
        /// </summary>
        private PeriodSource()
            : this(null)
        {
        }

        public PeriodSource(SessionContext context)
            : base(context)
        {
            log = LogManager.GetLogger(typeof(PeriodSource));
        }

        public override bool IsActive()
        {
            // This calls the base Validate, since this class declares none; the marker is the
            // single cell at arguments 5 and 119.
            Validate();
            string code = Source().A(5, 119);
            return StringTable.GetString23474().CompareTo(code) == 0;
        }

        protected override IRow FindRow(int sheet)
        {
            int count = Source().d();
            log.DebugFormat(StringTable.GetString23463(), count);
            for (int row = 1; row <= count; row++)
            {
                // A header row needs the expected text in columns 1, 7 and 137; the first such row
                // in the sheet wins.
                if (Operators.CompareString(Source().A(sheet, row, 1), StringTable.aGo(), false) == 0 && Operators.CompareString(Source().A(sheet, row, 7), StringTable.Bpa(), false) == 0 && Operators.CompareString(Source().A(sheet, row, 137), StringTable.aWR(), false) == 0)
                {
                    log.DebugFormat(StringTable.GetString23464(), sheet, row, 1);
                    return (IRow)((ValueBlock)Source().c()[sheet]).a[row, 1];
                }
            }
            return null;
        }

        protected override IViewContext CreateCursor()
        {
            if (currentRow == null)
            {
                return null;
            }
            // Only a current row whose column 32 matches gets a PeriodEntryBuilder.
            if (Operators.CompareString(source.A(currentRow.C, currentRow.B, 32), StringTable.ra(), false) == 0)
            {
                return new PeriodEntryBuilder(this);
            }
            return null;
        }

        public override string ReportName()
        {
            return StringTable.GetString23474();
        }
    }

    [ComVisible(true)]
    public class PeriodEntryBuilder : RowCursorBase
    {
        public PeriodEntryBuilder(ImportStrategy strategy)
            : base(strategy)
        {
            log = LogManager.GetLogger(typeof(PeriodEntryBuilder));
        }

        public override IRecordSource Next()
        {
            checked
            {
                rowIndex++;
                // Unlike AccountEntryBuilder, the note is started before the skip check; a skipped
                // row still returns null.
                StringBuilder stringBuilder = new StringBuilder();
                stringBuilder.AppendFormat(StringTable.GetString23475(), Path.GetFileName(Source().C()));
                if (IsRowSkipped(Window().b().C, Width(), 1))
                {
                    return null;
                }
                Measurement measurement = new Measurement();
                // Column 7 is the key and column 72 the parent; the RecordBase cast selects the
                // base Path, which rejects null.
                measurement.Exists(Source().A(Width(), 7));
                ((RecordBase)measurement).Path(Source().A(Width(), 72));
                string yearText = Source().A(Width(), 62);
                string copiesText = Source().A(Width(), 102);
                string quantityText = Source().A(Width(), 110);
                string baseQuantityText = Source().A(Width(), 121);
                string baseAmountText = Source().A(Width(), 129);
                string amountText = Source().A(Width(), 137);
                if (measurement.GetInstance().Length == 0)
                {
                    throw new ImportException(StringTable.GetString23469(), null, StringTable.Bey());
                }
                if (yearText.Length > 0)
                {
                    // int.Parse throws on non-numeric text, and DateTime throws for years outside
                    // 1 to 9999; a year N becomes January 1 of year N.
                    int year = int.Parse(yearText);
                    measurement.MeasuredOn(new DateTime(year, 1, 1));
                }
                else
                {
                    // A missing year is not fatal: a warning is appended to the note instead.
                    stringBuilder.Append(StringTable.GetString23476());
                }
                if (copiesText.Length > 0)
                {
                    measurement.Copies(int.Parse(copiesText));
                }
                else
                {
                    stringBuilder.Append(StringTable.GetString23477());
                }
                if (quantityText.Length > 0)
                {
                    measurement.Quantity(ParseAmount(quantityText));
                }
                else if (copiesText.Length > 0)
                {
                    // A missing quantity is written into the note only when copies were given.
                    stringBuilder.Append(StringTable.GetString23478());
                }
                // Base quantity is parsed as an integer, so text such as "1.5" throws
                // FormatException rather than being rounded.
                if (baseQuantityText.Length > 0)
                {
                    ((RecordBase)measurement).Quantity(int.Parse(baseQuantityText));
                }
                if (baseAmountText.Length > 0)
                {
                    ((RecordBase)measurement).Amount(ParseAmount(baseAmountText));
                }
                if (amountText.Length > 0)
                {
                    // Column 137 is also the column FindRow tests on the header row.
                    measurement.Amount(ParseAmount(amountText));
                }
                // The note holds the file name plus any warnings appended above.
                measurement.Note(stringBuilder.ToString());
                return measurement;
            }
        }
    }
}
