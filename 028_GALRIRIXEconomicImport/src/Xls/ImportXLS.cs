/*
 * Reads Excel workbooks through late-bound COM automation and exposes each worksheet as an ISource
 * of rows. TableConnection starts Excel, opens the file and hands out a Source per sheet index.
 * Each Source copies the used range of its sheet into the object[,] sheetValues when it is built,
 * and Enumerator walks that array by row number, returning itself as each row. Every COM wrapper
 * owns one reference and releases it in Dispose, so callers wrap them in using blocks, and calls
 * into Excel run inside BookmarkThreadCulture.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Configuration;
using System.Threading;
using System.Text;
using log4net;
using GALRIRIX.Merger;
using OBVEVO.Common.CS;

using GALRIRIX.Economic.Import;
using Excel;

namespace GALRIRIX.Economic.Import.Xls
{
    /// <summary>
    /// Holds one COM object together with its runtime type and the culture passed to every
    /// late-bound call. The MemberGet overloads read a property by name through InvokeMember with
    /// no argument, one argument or an argument array, and subclasses build typed accessors on
    /// them.
    /// </summary>
    public class ComObjectWrapper : IDisposable
    {
        public CultureInfo m_Culture = null;
        public object m_Object = null;
        public Type m_Type = null;

        public ComObjectWrapper(CultureInfo culture, object obj)
        {
            m_Culture = culture;
            m_Object = obj;
            m_Type = m_Object.GetType();
        }
        /// <summary>
        /// Releases the held reference once and clears it, so a second Dispose does nothing.
        /// Wrappers returned by member calls own their own references and need their own Dispose.
        /// </summary>
        public void Dispose()
        {
            if (m_Object != null)
            {
                Marshal.ReleaseComObject(m_Object);
                m_Object = null;
            }
        }

        public object MemberGet(string name)
        {
            return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, null, m_Culture);
        }
        public object MemberGet(string name, object arg)
        {
            return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, new Object[] { arg }, m_Culture);
        }
        public object MemberGet(string name, object[] args)
        {
            return m_Type.InvokeMember(name, BindingFlags.GetProperty, null, m_Object, args, m_Culture);
        }
    }

    /// <summary>
    /// Row() and Column() give the row and column of the wrapped cell; Source uses the last-cell
    /// result to size the block it copies.
    /// </summary>
    public class ExcelSpecialCells : ComObjectWrapper
    {
        public ExcelSpecialCells(CultureInfo culture, object cells)
            : base(culture, cells)
        {
        }

        public int Row()
        {
            return (int)MemberGet("Row");
        }
        public int Column()
        {
            return (int)MemberGet("Column");
        }
    }

    public class ExcelRange : ComObjectWrapper
    {
        public ExcelRange(CultureInfo culture, object range)
            : base(culture, range)
        {
        }

        /// <summary>
        /// Value is read as object[,]; CopySheetValues and Enumerator index the result from 1 in
        /// both dimensions.
        /// </summary>
        public object[,] Value()
        {
            return (object[,])MemberGet("Value");
        }
        public object[,] Value2()
        {
            return (object[,])MemberGet("Value2");
        }
    }

    public class ExcelCells : ComObjectWrapper
    {
        public ExcelCells(CultureInfo culture, object cells)
            : base(culture, cells)
        {
        }

        /// <summary>
        /// Passes Type.Missing for the optional second argument of SpecialCells, so only the cell
        /// type selects the result.
        /// </summary>
        public ExcelSpecialCells SpecialCells(XlCellType ctype)
        {
            return new ExcelSpecialCells(m_Culture,
                MemberGet("SpecialCells", new object[] { ctype, System.Type.Missing }));
        }
        public ExcelRange Range(string a1, string a2)
        {
            return new ExcelRange(m_Culture,
                MemberGet("Range", new object[] { a1, a2 }));
        }
    }

    public class ExcelSheet : ComObjectWrapper
    {
        public ExcelSheet(CultureInfo culture, object sheet)
            : base(culture, sheet)
        {
        }

        public string Name()
        {
            return (string)MemberGet("Name");
        }

        public ExcelCells Cells()
        {
            return new ExcelCells(m_Culture, MemberGet("Cells"));
        }
    }

    public class ExcelSheets : ComObjectWrapper
    {
        public ExcelSheets(CultureInfo culture, object sheets)
            : base(culture, sheets)
        {
        }

        public int Count()
        {
            return (int)MemberGet("Count");
        }

        /// <summary>
        /// Takes a 0-based index and adds 1 for the COM Item property, so index 0 gives the first
        /// sheet.
        /// </summary>
        public ExcelSheet Item(int i)
        {
            return new ExcelSheet(m_Culture, MemberGet("Item", i + 1));
        }
    }

    public class ExcelWorkbook : ComObjectWrapper
    {
        public ExcelWorkbook(CultureInfo culture, object workbook)
            : base(culture, workbook)
        {
        }

        public ExcelSheets Sheets()
        {
            return new ExcelSheets(m_Culture, MemberGet("Sheets"));
        }
    }

    public class ExcelWorkbooks : ComObjectWrapper
    {
        public ExcelWorkbooks(CultureInfo culture, object workbooks)
            : base(culture, workbooks)
        {
        }

        public void Close()
        {
            MemberGet("Close");
        }

        /// <summary>
        /// Closes any workbooks already open in this Excel instance first, then calls Open with the
        /// file name and Type.Missing for each of the twelve remaining optional parameters.
        /// </summary>
        public ExcelWorkbook OpenWorkbook(string FileName)
        {
            Close();
            return new ExcelWorkbook(m_Culture, MemberGet("Open",
                new object[] { FileName, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing,
					System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing, System.Type.Missing }));
        }
    }

    /// <summary>
    /// Owns the Excel instance started for one import. Its culture comes from Excel's UI language
    /// and is passed to every late-bound call made by it and by the wrappers it creates.
    /// </summary>
    public class ExcelApplication : IDisposable
    {
        private CultureInfo m_Culture = null;
        private Excel.Application m_Application = null;
        private Type m_Type = null;

        public ExcelApplication()
        {
            // Starts Excel by CLSID through COM activation and casts the result to the interop
            // Application type.
            m_Application = (Excel.Application)Activator.CreateInstance(
                Marshal.GetTypeFromCLSID(new Guid("00024500-0000-0000-C000-000000000046")));
            m_Type = m_Application.GetType();
            // The UI language id becomes the culture for all later calls, so those calls use the
            // culture that Excel's interface runs in.
            int iLanguageId = m_Application.LanguageSettings[Office.MsoAppLanguageID.msoLanguageIDUI];
            m_Culture = new CultureInfo(iLanguageId);
        }

        /// <summary>
        /// Swaps the calling thread's CurrentCulture for the given culture on construction and puts
        /// the old one back on Dispose; clearing m_OldCI makes a second Dispose a no-op.
        /// </summary>
        class Bookmark: IDisposable
		{
			CultureInfo m_OldCI;
			Thread m_Thread;

			public Bookmark( CultureInfo culture )
			{
				m_Thread = Thread.CurrentThread;
				m_OldCI = m_Thread.CurrentCulture;
				m_Thread.CurrentCulture = culture;
			}

			public void Dispose()
			{
				if( m_OldCI != null )
				{
					m_Thread.CurrentCulture = m_OldCI;
					m_OldCI = null;
				}
			}

		}
		
        /// <summary>
        /// Meant for a using block around Excel calls. TableConnection and Source use it this way,
        /// so text formatted inside the block, such as the date strings made in CopySheetValues,
        /// follows Excel's culture.
        /// </summary>
        public IDisposable BookmarkThreadCulture()
		{
			return new Bookmark( m_Culture );
		}

        /// <summary>
        /// Returns a new wrapper around the Workbooks collection on each call; the caller must
        /// dispose it.
        /// </summary>
        public ExcelWorkbooks Workbooks()
        {
            return new ExcelWorkbooks(m_Culture,
                m_Type.InvokeMember("Workbooks", BindingFlags.GetProperty, null, m_Application,
                null, m_Culture));
        }

        /// <summary>
        /// Write-only. TableConnection sets it to false before opening the file so that Excel shows
        /// no alert dialogs.
        /// </summary>
        public bool DisplayAlerts
        {
            set
            {
                m_Type.InvokeMember("DisplayAlerts", BindingFlags.SetProperty, null, m_Application,
                    new object[] { value }, m_Culture);
            }
        }

        /// <summary>
        /// Shuts Excel down in steps nested in finally blocks, so each later step runs even if an
        /// earlier one throws: close all workbooks, Quit, release the COM reference, then clear the
        /// field.
        /// </summary>
        public void Dispose()
        {
            if (m_Application != null)
            {
                try
                {
                    using (ExcelWorkbooks workbooks = Workbooks())
                        workbooks.Close();
                }
                finally
                {
                    try
                    {
                        m_Application.Quit();
                    }
                    finally
                    {
                        try
                        {
                            Marshal.ReleaseComObject(m_Application);
                        }
                        finally
                        {
                            m_Application = null;
                            // Collect garbage for releasing all com-resourses
                            GC.Collect(GC.MaxGeneration);
                            // The first collection queues the finalizers of unreachable
                            // runtime-callable wrappers, the wait runs them, and the second
                            // collection frees what those finalizers let go.
                            GC.WaitForPendingFinalizers();
                            GC.Collect(GC.MaxGeneration);
                        }
                    }
                }
            }
        }
    }

    /// <summary>
    /// Opens one workbook in its own Excel instance and serves each sheet as a Source. It must be
    /// disposed to close the workbook and end Excel.
    /// </summary>
    public class
        TableConnection
        :
            ISourceBatch, IDisposable
    {
        ExcelApplication excel = null;
        ExcelWorkbook workbook = null;

        public TableConnection( string FileName )
        {
            // If anything fails after Excel has started, the catch disposes what was created and
            // rethrows, so no Excel instance is left running.
            excel = new ExcelApplication();
            try
            {
                using (excel.BookmarkThreadCulture())
                {
                    excel.DisplayAlerts = false;
                
                    log.Info(string.Format("open \"{0}\"", FileName));

                    // The Workbooks wrapper is released right after Open; the returned workbook
                    // keeps its own reference in the field.
                    using (ExcelWorkbooks workbooks = excel.Workbooks())
                        workbook = workbooks.OpenWorkbook(FileName);
                }
            }
            catch
            {
                Dispose();
                throw;
            }
        }

        #region ISourceBatch Members

        public void
            PrepareColumnParsersByDefault( ISource s, SettingsBase settings )
        {
        }

        /// <summary>
        /// Each call builds a new Source for 0-based sheet index i. The Source shares this
        /// connection's Excel and workbook and copies the sheet's data at once, and it is valid
        /// only until this connection is disposed.
        /// </summary>
        public ISource GetSource( int i )
        {
            return new Source( excel, workbook, i );
        }

        #endregion
        /// <summary>
        /// The workbook is released before Excel is shut down, both inside the culture bookmark.
        /// Setting excel to null makes repeated calls do nothing.
        /// </summary>
        public void Dispose()
        {
            if (excel != null)
            {
                using (excel.BookmarkThreadCulture())
                {
                    if (workbook != null)
                    {
                        workbook.Dispose();
                        workbook = null;
                    }
                    excel.Dispose();
                }
                excel = null;
            }
        }

        /// <summary>
        /// Opens a wrapper for each sheet in turn, reads its name and releases it. The order of the
        /// list matches the indexes that GetSource accepts.
        /// </summary>
        public System.Collections.IEnumerable
            GetSourceNames()
        {
            using (excel.BookmarkThreadCulture())
            {
                System.Collections.ArrayList list = new System.Collections.ArrayList();
                using (ExcelSheets sheets = workbook.Sheets())
                {
                    int count = sheets.Count();
                    for (int i = 0; i < count; i++)
                    using (ExcelSheet sheet = sheets.Item(i))
                        list.Add(sheet.Name());
                }
                return list;
            }
        }

        public string
            SourceTitle
        {
            get
            {
                return "Лист";
            }
        }

        public bool
            WantChooseFirstLine
        {
            get
            {
                return true;
            }
        }

        private static readonly ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
    }

    /// <summary>
    /// Walks the rows of a Source's copied array. Current returns the enumerator itself, so the
    /// object a caller holds always shows the row last reached and must be read before the next
    /// MoveNext.
    /// </summary>
    public class
        Enumerator
        :
            IEnumerator, ISourceRow
    {
        Source source;
        int number = 0;

        internal Enumerator( Source source )
        {
            this.source = source;
			// number is the 1-based row index; starting one before first_row lets the first
			// MoveNext land on first_row.
			this.number = this.source.first_row - 1;
        }

        #region IEnumerator Members

        public bool
            MoveNext()
        {
			number++;
            // Rows run up to and including count, the last used row. Example: first_row 2 and
            // count 4 give rows 2, 3 and 4, then false.
            return number <= source.count;
        }

        public void
            Reset()
        {
			// Reads first_row again, so a GetExactRows call made since construction moves the
			// restart point.
			number = source.first_row - 1;
        }

        public object
            Current
        {
            get
            {
                return this;
            }
        }

        /// <summary>
        /// icolumn is 0-based and is shifted to the array's 1-based column. Empty cells and a
        /// missing array both give an empty string, while a column past the copied width throws,
        /// which GetColumnNames relies on.
        /// </summary>
        public string
			GetColumnValue( int icolumn )
		{
			if( source.sheetValues == null )
				return "";
			object obj = source.sheetValues[ number, icolumn+1 ];
			if( obj == null )
				return "";
			return obj.ToString();
		}

        #endregion
    }

    /// <summary>
    /// Represents one worksheet. The constructor copies the sheet's values from A1 to the last used
    /// cell into sheetValues, so later reads make no calls to Excel. first_row is shared with
    /// enumeration and is changed by GetRows and GetExactRows.
    /// </summary>
    public class
        Source
        :
            ISource, System.Collections.IEnumerable
    {
        internal ExcelApplication excel;
		internal ExcelWorkbook workbook;
        internal int sheetNumber;
        internal int first_row = 1;
        internal int count = 0;
        internal int column_count = 0;
        IList<string> column_names = null;

        internal Source(ExcelApplication app, ExcelWorkbook workbook, int tnum)
        {
            excel = app;
			this.workbook = workbook;
			sheetNumber = tnum;

            using (excel.BookmarkThreadCulture())
            {
                using (ExcelSheets sheets = workbook.Sheets())
                using (ExcelSheet sheet = sheets.Item(sheetNumber))
                using (ExcelCells cells = sheet.Cells())
                using (ExcelSpecialCells scells = cells.SpecialCells(XlCellType.xlCellTypeLastCell))
                {
                    // The last used cell gives both the row count and the column count of the
                    // copied block.
                    count = scells.Row();
                    int initial_count = count;
                    // With a single used row the copy is widened to two rows, and count is set
                    // back to 1 afterwards, so Count and enumeration still report one row.
                    if (initial_count == 1)
                    {
                        count = 2;
                    }

                    column_count = scells.Column();
                    string col_name = ColNoToName(column_count);

                    try
                    {
                        CopySheetValues( cells, column_count, count );
                    }
                    catch (System.Exception exc)
                    {
                        // A failed copy is retried only when the column count is 256 and the inner
                        // exception text carries that HRESULT; the retry copies 205 columns. Any
                        // other error is rethrown.
                        bool col_limit = (exc.InnerException.Message.Contains("Исключение из HRESULT: 0x800A03EC")); 
                        if ((column_count == 256) && (col_limit))
                        {
                            // среагировали на ограничение колонки 256
                            column_count = 205;
                            col_name = ColNoToName(column_count);
                            CopySheetValues( cells, column_count, count );
                        }
                        else
                        {
                            throw exc;
                        }
                    }

                    if (initial_count == 1)
                    {
                        count = 1;
                    }
                }
            }
        }

        /// <summary>
        /// Reads the rectangle from A1 to the given column and row in one call; for example, column
        /// 3 and row 10 give the range A1:C10.
        /// </summary>
        private void CopySheetValues( ExcelCells cells, int column, int row )
        {
            string iend = ColNoToName(column);
            // копируем в память
            using (ExcelRange range = cells.Range("A1", iend + Convert.ToString(row)))
            {
                sheetValues = range.Value();
                DateTime dt;
                for (int i = 1; i <= sheetValues.GetLength(0); i++)
                {
                    for (int j = 1; j <= sheetValues.GetLength(1); j++)
                    {
                        object val = sheetValues[i, j];
                        if (val != null)
                        {
                            // Numbers stay as they are. Any other value whose text
                            // DateTime.TryParse accepts under the current culture is replaced by
                            // its short date string, which drops any time part.
                            if (val is double)
                            {
                                sheetValues[i, j] = val;
                            }
                            else
                            {
                                if (DateTime.TryParse(val.ToString(), out dt))
                                    sheetValues[i, j] = dt.ToShortDateString();
                            }
                        }
                    }
                }
            }
        }
#pragma warning disable 0169
        private static readonly ILog log = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
#pragma warning restore 0169

        /// <summary>
        /// Last used row of the sheet, counted from 1 and including any header row.
        /// </summary>
        public int Count
        {
            get
            {
                return count;
            }
        }

        internal object[,] sheetValues;

        public string GetSourceName()
        {
            return string.Empty;
        }

        /// <summary>
        /// Возвращает имя колонки Excel (нумерация с ИНДЕКСА = 1)
        /// </summary>
        /// <param name="colNo">номер колонки</param>
        /// <returns>Имя колонки</returns>
        public string ColNoToName( int colNo )
        {
            System.Text.ASCIIEncoding encoding = new ASCIIEncoding();
            
            int tmp1 = 0;
            int tmp2 = 0;
            int first = 0; // есть смысл отбрасывать не указывать нулевой символ в строке
            int n_bytes = 2;

            // Builds at most two letters from the quotient and remainder by 26, offsetting each by
            // 64 so that 1 maps to 'A' (65). Example: 28 gives quotient 1 and remainder 2, so 65
            // and 66, which is "AB".
            if(colNo > 0)
            {
                tmp1 = colNo / 26;
                tmp2 = colNo % 26; // остаток не обязательно <26. напр(52 / 26 = 2,остаток 0, тогда надо отнять 1 от tmp1=1  и добавить 26 которые в остатке)

                // A zero remainder means the last letter is Z, so one is borrowed from the
                // quotient and 26 is given to the remainder. Example: 52 gives 2 and 0, which
                // become 65 and 90, "AZ"; 26 gives 1 and 0, which become 64 and 90.
                if ((tmp2 == 0) && (tmp1 != 0))
                {
                    tmp1 += 64 - 1;
                    tmp2 = tmp2 + 64 + 26;
                }
                else
                {
                    tmp1 += 64;
                    tmp2 += 64;
                }

                // Values outside 'A' to 'Z' become 0 and are left out of the result. Example: for
                // 5 the quotient is 0, so 64 is dropped, the string starts at the second byte and
                // the result is "E".
                if ((tmp1 < 65) || (tmp1 > 90)) tmp1 = 0;
                if ((tmp2 < 65) || (tmp2 > 90)) tmp2 = 0;

                if((tmp1 == 0) && (tmp2 == 0)) return "";

                if(tmp1 == 0)
                {
                    first  = 1;
                    n_bytes = 1;
                }

                if(tmp2 == 0) n_bytes = 1;

                byte[] mychars = { Convert.ToByte(tmp1), Convert.ToByte(tmp2) };

                return encoding.GetString(mychars, first, n_bytes);
            }
            else
                return "";

        }

        /// <summary>
        /// Reads the first sheet row once and caches it as the column names, one per copied column.
        /// It also resets first_row to 1 through GetExactRows(0). If a read throws, column_count is
        /// set to i - 1 and the loop stops.
        /// </summary>
        public System.Collections.IEnumerable GetColumnNames()
        {
            if( column_names == null )
            {
                // получаем имена колонок
                column_names = new List<string>();
                foreach (ISourceRow obj in this.GetExactRows(0))
                {
                    for( int i = 0; i < this.column_count; ++i )
                    {
                        try
                        {
                            column_names.Add(obj.GetColumnValue(i));
                        }
                        catch( System.Exception )
                        {
                            this.column_count = i - 1;
                            // среагировали на превышенеи диапазона
                            break;
                        }
                    }
                    // Only the first row is used; this break leaves the loop after it.
                    break;
                }
            }

            return column_names;
        }

        public System.Collections.IEnumerable GetExactRows(int FromRow)
        {
			// FromRow is 0-based and becomes a 1-based row clamped to count and to 1. Example:
			// with count 5, FromRow 0 gives first_row 1 and FromRow 9 gives 5.
			int from = FromRow+1;
            first_row = from > count ? count : from < 1 ? 1 : from;
            // Returns the Source itself. The new start row applies to enumerators created after
            // this call and to Reset on existing ones.
            return this;
        }

        public System.Collections.IEnumerable GetRows()
        {
			first_row = 1;
            return this;
        }

		#region IEnumerable Members

        public System.Collections.IEnumerator GetEnumerator()
		{
			return new Enumerator( this );
		}

		#endregion

        public WordEnding ColumnTitle
        {
            get
            {
                return new WordEnding( "Столбец", "Столбца", "Столбцов" );
            }
        }

        /// <summary>
        /// The row number shown is settings.first_line + irow, so first_line 3 and irow 2 give row
        /// 5. The file appears with its full path when OptWriteAbsolutePathForFile is checked,
        /// otherwise by name only.
        /// </summary>
        public string PrepareImportNote(DateTime time, SettingsBase settings, int irow)
        {
            string filename = settings.options.OptWriteAbsolutePathForFile.Checked ? 
                settings.file_name : Path.GetFileName(settings.file_name);
            return string.Format("{0} Импортировано из {1}-й строки {2}-й страницы файла\r\n \"{3}\"",
                time, settings.first_line + irow, settings.start_page, filename);
        }
    }

    /// <summary>
    /// Registers the XLS source type with its display name and extension filters. CreateSourceBatch
    /// opens the file in Excel at once by building a TableConnection on settings.file_name.
    /// </summary>
    public class Specification : FileTypeSpecification
    {
        public Specification():
            base( SourceType.XLS, "Excel файл (XLS)", "XLS;*.XLSX", "Excel файл XLS (*.xls, *.xlsx)")
        {
        }

        public override AbstractImporterBase CreateImporter( SettingsBase settings, IHomeBase home)
        {
            return null;
        }

        public override ISourceBatch CreateSourceBatch( SettingsBase settings )
        {
            return new TableConnection( settings.file_name );
        }
    }
}
