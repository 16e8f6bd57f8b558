/*
 * Loads the used area of one worksheet into a one-based object[,] in ExcelRowSet's constructor,
 * then serves rows from that array without further COM calls. The row and column counts come from
 * the sheet's constant cells, and cell texts that parse as dates are rewritten as short date
 * strings. Position, set by Items(start) or Items2, is the one-based first row a RowEnumerator
 * yields. Each enumerator reads Position when created or reset, and its Current is the enumerator
 * itself, acting as an ILabelProvider for the current row. Items() caches the first row's labels
 * as headers.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using App.Builders;
using App.Import2;
using App.Resources;
using PersonalPropertyReports;

namespace App.Csv
{
   
    /// <summary>
    /// Walks rows Position through RowCount of the row set. For example, Position 2 and RowCount 4
    /// yield rows 2, 3 and 4.
    /// </summary>
    public class RowEnumerator : IEnumerator, ILabelProvider
    {
        private ExcelRowSet rowSet;

        private int index;

        internal RowEnumerator(ExcelRowSet rowSet)
        {
            this.rowSet = rowSet;
            // Starts one row before Position, so the first MoveNext lands on it.
            index = this.rowSet.Position - 1;
        }

        public bool MoveNext()
        {
            index++;

            // The bound is inclusive because Cells is one-based.
            return index <= rowSet.RowCount;
        }

        public void Reset()
        {
            index = rowSet.Position - 1;
        }

        public object Current
        {
            // Returns the enumerator itself, so a caller holding Current sees later rows after
            // each MoveNext; read labels before advancing.
            get { return this; }
        }

        public string LabelFor(int field)
        {
            // A row set whose cells were never loaded yields the empty text for every field.
            if (rowSet.Cells == null)
                return StringTable.EmptyText();

            // The field is zero-based while the array column is field + 1, so field 0 reads column
            // A.
            object value = rowSet.Cells[index, field + 1];
            if (value != null)
                return value.ToString();
            return StringTable.EmptyText();
        }
    }

    /// <summary>
    /// Rows of one worksheet of an open workbook.
    /// </summary>
    public class ExcelRowSet : IItemSet, IEnumerable
    {
        #region Internal fields

        internal ExcelHost Host;
        internal Workbook2 Workbook;
        internal int RowCount;
        internal int ColumnCount;
        /// <summary>
        /// One-based two-dimensional array from the range's Values, rows first. It is filled by
        /// LoadCells and read by RowEnumerator.LabelFor.
        /// </summary>
        internal object[,] Cells;
        internal int SheetIndex;
        
        #endregion

        #region Private fields

        /// <summary>
        /// One-based first row for new enumerators. Items(start) caps it at RowCount and otherwise
        /// keeps it at least 1.
        /// </summary>
        internal int Position = 1;

        /// <summary>
        /// Header labels of the first row, built by the first Items() call and returned unchanged
        /// afterwards.
        /// </summary>
        private IList<string> headers;
        #endregion

        #region Public methods

        internal ExcelRowSet(ExcelHost host, Workbook2 workbook, int index)
        {
            Host = host;
            Workbook = workbook;

            SheetIndex = index;
            using (Host.BeginCultureScope())
            {
                using (WorksheetCollection worksheets = Workbook.GetWorksheets())
                {
                    using (Worksheet2 worksheet = worksheets.GetItem(SheetIndex))
                    {
                        using (RangeCollection ranges = worksheet.GetRanges())
                        {
                            // CellKind.Constants limits the extent to cells holding constants, and
                            // its row and column counts size the loaded range.
                            using (UsedExtent extent = ranges.FindExtent(CellKind.Constants))
                            {
                                RowCount = extent.GetRowCount();
                                int originalRows = RowCount;
                                // Padding a one-row sheet to two rows makes the loaded range at
                                // least two cells tall, so Values comes back as a two-dimensional
                                // array for the cast in GetValues.
                                if (originalRows == 1)
                                    RowCount = 2;

                                ColumnCount = extent.GetColumnCount();
                                GetColumnLetter(ColumnCount);

                                try
                                {
                                    LoadCells(ranges, ColumnCount, RowCount);
                                }
                                catch (Exception ex)
                                {
                                    // A failure is retried only when ColumnCount is 256 (column
                                    // IV) and the inner message contains the column-limit error
                                    // text. The retry uses 205 columns (column GW), and any other
                                    // failure is rethrown.
                                    bool tooWide = ex.InnerException.Message.Contains(StringTable.ExcelColumnLimitError());
                                    if (ColumnCount != 256 || !tooWide)
                                        throw ex;

                                    ColumnCount = 205;
                                    GetColumnLetter(ColumnCount);
                                    LoadCells(ranges, ColumnCount, RowCount);
                                }

                                // Undoes the padding, so Count and enumeration see the sheet's
                                // single row.
                                if (originalRows == 1)
                                    RowCount = 1;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the rectangle from the first cell address to the column letter plus row number and
        /// replaces Cells with its values. For example, 3 columns and 10 rows give the second
        /// corner C10.
        /// </summary>
        private void LoadCells(RangeCollection ranges, int columns, int rows)
        {
            string lastColumn = GetColumnLetter(columns);
            using (RangeValues range = ranges.GetRange(StringTable.FirstCellAddress(), lastColumn + Convert.ToString(rows)))
            {
                
                Cells = range.GetValues();
                for (int row = 1; row <= Cells.GetLength(0); row++)
                {
                    for (int column = 1; column <= Cells.GetLength(1); column++)
                    {
                        object value = Cells[row, column];
                        if (value != null)
                        {
                            if (value is double)
                                Cells[row, column] = value;
                            else
                            {
                                // Numbers stay as they are. Any other non-null value is turned to
                                // text, and if DateTime.TryParse accepts it under the thread
                                // culture set by the host's scope, it is replaced by its short
                                // date string. Text that does not parse stays unchanged.
                                DateTime date;
                                if (DateTime.TryParse(value.ToString(), out date))
                                    Cells[row, column] = date.ToShortDateString();
                            }
                        }
                    }
                }
            }
        }
        #endregion
        #region DataTransfer Members

        public int Count
        {
            // The sheet's row count, after the one-row padding has been undone.
            get { return RowCount; }
        }

        public string Label()
        {
            return string.Empty;
        }

        #endregion

        #region Private methods
        
        // The column number is 1-based.
        public string GetColumnLetter(int column)
        {
            // Maps a column number to a one- or two-letter name through ASCII codes 65 to 90. The
            // quotient and remainder by 26 give the two letters, and a zero remainder borrows one
            // from the quotient so the last letter becomes Z. For example, 1 gives A, 26 gives Z,
            // 27 gives AA, 52 gives AZ and 256 gives IV.
            ASCIIEncoding encoding = new ASCIIEncoding();
            int first = 0;
            int second = 0;
            int start = 0;
            int length = 2;

            if (column > 0)
            {
                first = column / 26;
                second = column % 26;
                if (second == 0 && first != 0)
                {
                    first += 63;
                    second += 64 + 26;
                }
                else
                {
                    first += 64;
                    second += 64;
                }

                // A code outside A to Z is cleared. This drops the leading letter for
                // single-letter columns, where first is 64.
                if (first < 65 || first > 90)
                    first = 0;
                if (second < 65 || second > 90)
                    second = 0;

                if (first == 0 && second == 0)
                    return StringTable.EmptyText();

                // Setting start to 1 skips the cleared first byte, so only the second letter is
                // decoded.
                if (first == 0)
                {
                    start = 1;
                    length = 1;
                }
                if (second == 0)
                    length = 1;

                byte[] letters = new byte[] { Convert.ToByte(first), Convert.ToByte(second) };

                return encoding.GetString(letters, start, length);
            }
            // Zero or negative column numbers give the empty text.
            return StringTable.EmptyText();
        }

        public IEnumerable Items()
        {
            // Reads labels from the first row only, through Items(0), which also sets Position to
            // 1. It takes one label per column up to ColumnCount, and a column whose label throws
            // ends the list and lowers ColumnCount. The outer break stops after that first row.
            if (headers == null)
            {
                headers = new List<string>();

                foreach (ILabelProvider row in Items(0))
                {
                    for (int column = 0; column < ColumnCount; column++)
                    {
                        try
                        {
                            headers.Add(row.LabelFor(column));
                        }
                        catch (Exception)
                        {
                            ColumnCount = column - 1;
                            break;
                        }
                    }
                    break;
                }
            }
            return headers;
        }

        public IEnumerable Items(int start)
        {
            // The start is zero-based. start + 1 is capped at RowCount and raised to at least 1,
            // so start 0 gives row 1 and start 9 with RowCount 4 gives row 4.
            int position = start + 1;
            Position = position > RowCount ? RowCount : position < 1 ? 1 : position;
            return this;
        }

        public IEnumerable Items2()
        {
            // Enumeration begins again at row 1, the same row Items() reads headers from.
            Position = 1;
            return this;
        }

        public IEnumerator GetEnumerator()
        {
            // Each call creates an independent enumerator that copies Position at that moment.
            return new RowEnumerator(this);
        }

        public PluralForm Owner
        {
            get { return new PluralForm(StringTable.RowWordOne(), StringTable.RowWordFew(), StringTable.RowWordMany()); }
        }

        public string Format(DateTime time, Document2 document, int index)
        {
            // The file part is the full path or only the file name, depending on the document's
            // path option. The row number passed on is document.Offset + index.
            string fileName = document.Options.Paths.UseFullPath() ? document.FilePath : Path.GetFileName(document.FilePath);
            return string.Format(StringTable.RowSetFormat(), new object[] { time, document.Offset + index, document.BatchSize, fileName });
        }
        #endregion

        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
    }
}
