/*
 * Reads Excel workbooks through Excel automation. TableConnection opens the file and lists sheet
 * names. Source loads one sheet's whole used range into a one-based object array, and Enumerator
 * walks that array row by row as ISourceRow values. Every Excel call runs inside
 * BookmarkThreadCulture, so the thread culture matches Excel's. Specification connects the XLS
 * source type to TableConnection.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;

using log4net;

namespace GALRIRIX.Economic.Import.Xls
{
	public class TableConnection : ISourceBatch
	{
		#region Declares

		static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		private ExcelApplication application;
		private ExcelWorkbook workbook;

        #region Constructors

        /// <summary>
        /// Starting Excel and opening the workbook are a single unit: if anything throws, Dispose
        /// shuts Excel down and the exception is rethrown.
        /// </summary>
        public TableConnection(string FileName)
        {            
            application = new ExcelApplication();
            try
            {
                using (application.BookmarkThreadCulture())
                {
                    // Alerts are switched off before opening, so Excel does not show dialogs while
                    // the workbook loads.
                    application.DisplayAlerts = false;

                    log.Info(string.Format("open \"{0}\"", FileName));
                    using (ExcelWorkbooks books = application.Workbooks())
                    {
                        workbook = books.OpenWorkbook(FileName);
                    }
                }
            }
            catch
            {
                Dispose();
                throw;
            }
        }
        #endregion

        #endregion

        #region ISourceBatch Members
        public void PrepareColumnParsersByDefault(ISource s, SettingsBase settings)
        {
        }
        /// <summary>
		/// Метод выдает источник по номеру
		/// </summary>
		/// <param name="i">Номер источника</param>
		/// <returns>Интерфейс подключения к источнику</returns>
		public ISource GetSource(int i)
		{
			// Each call builds a new Source, which reads the sheet at zero-based index i at once;
			// both Source objects share the same application and workbook.
			return new Source(application, this.workbook, i);
		}
        /// <summary>
        /// Освобождает занимаемые ресурсы.
        /// </summary>
		public void Dispose()
		{			
			// The workbook is released before the application quits. Both happen under Excel's
			// culture, which is restored before the application reference is cleared.
			if (this.application != null)
			{
				using (this.application.BookmarkThreadCulture())
				{
					if (this.workbook != null)
					{
						this.workbook.Dispose();
						this.workbook = null;
					}
					this.application.Dispose();
				}
				this.application = null;
			}
		}

		/// <summary>
		/// Возвращает коллекцию имен листов
		/// </summary>
		/// <returns>Коллекция имен листов</returns>
		public IEnumerable GetSourceNames()
		{
			using (this.application.BookmarkThreadCulture())
			{
				ArrayList names = new ArrayList();

				// Each sheet wrapper is disposed right after its name is read, so only one sheet
				// COM reference is held at a time.
				using (ExcelSheets sheets = workbook.Sheets())
                {					
					int count = sheets.Count();
					for(int i = 0; i < count; i++)
                    {
						using (ExcelSheet sheet = (ExcelSheet)sheets.Item(i))
						{
							names.Add(sheet.Name());
						}
					}
                }

				return names;
			}
		}

		public string SourceTitle
		{
			get { return "Лист"; }
		}

		public bool WantChooseFirstLine
		{
			get { return true; }
		}

		#endregion
	}

	/// <summary>
	/// The enumerator is also the row: Current returns the enumerator itself, so a row's values
	/// must be read before the next MoveNext.
	/// </summary>
	public class Enumerator : IEnumerator, ISourceRow
	{
		#region Declares
		internal Source source;
		internal int current;

        internal Enumerator(Source source)
        {
            this.source = source;
            // current starts one before firstrow, so the first MoveNext lands on firstrow.
            this.current = this.source.firstrow - 1;
        }
		#endregion

		#region IEnumerator Members

		public bool MoveNext()
		{
			this.current++;
			// Rows are one-based and count is the last used row; for example, with firstrow = 1
			// and count = 3, MoveNext succeeds three times.
			return this.current <= this.source.count;
		}

		public void Reset()
		{
			this.current = this.source.firstrow - 1;
		}

		public object Current
		{
            get
            {
                return this;
            }
		}

		#endregion

		#region ISourceRow Members

		public string GetColumnValue(int icolumn)
		{	
			if (this.source.values == null)
				return "";
            
			// Callers use zero-based columns and the array is one-based, so icolumn 0 reads array
			// column 1; null cells come back as empty strings.
			object value = this.source.values[this.current, icolumn + 1];
			if (value != null)
				return value.ToString();

			return "";
		}
		#endregion
	}

	public class Source : ISource, IEnumerable
	{
		#region Declares
        
        internal ExcelApplication application;
        internal ExcelWorkbook workbook;
        /// <summary>
        /// count is the last used row, collumnscount is the last used column, values holds the
        /// loaded cells, and firstrow is where new enumerators start.
        /// </summary>
        internal int count;
		internal int collumnscount;
        internal object[,] values;
        internal int tnum;
        internal int firstrow = 1;

        System.Collections.Generic.IList<string> _columns = null;
		#endregion

		#region Constructors

        public int Count
        {
            get { return this.count; }
        }
        internal Source(ExcelApplication app, ExcelWorkbook workbook, int tnum)
        {
            this.application = app;
            this.workbook = workbook;
            this.tnum = tnum;
            using (this.application.BookmarkThreadCulture())
            {
                using (ExcelSheets sheets = this.workbook.Sheets())
                {
                    using (ExcelSheet sheet = sheets.Item(this.tnum))
                    {
                        using (ExcelCells cells = sheet.Cells())
                        {
                            // The special cell is the sheet's last used cell; its row and column
                            // give the range A1 through that cell to load.
                            using (ExcelSpecialCells special = cells.SpecialCells(Excel.XlCellType.xlCellTypeLastCell))
                            {
                                this.count = special.Row();

                                int tmpCount = this.count;
                                // A one-row sheet is loaded as two rows, and count is set back to
                                // 1 after loading, so enumeration still sees one row.
                                if (tmpCount == 1)
                                    this.count = 2;

                                this.collumnscount = special.Column();
                                this.ColNoToName(this.collumnscount);

                                try
                                {
                                    this.loadRows(cells, this.collumnscount, this.count);
                                }
                                catch (Exception e)
                                {
                                    // The retry happens only when collumnscount is 0x100 and the
                                    // inner exception's message contains this text. It then
                                    // reloads with 0xCD columns; otherwise the exception is thrown
                                    // again.
                                    bool isAirlineTable = e.InnerException.Message.Contains("Исключение из HRESULT: 0x800A03EC");
                                    if (this.collumnscount != 0x100 || !isAirlineTable)
                                        throw e;

                                    this.collumnscount = 0xCD;
                                    this.ColNoToName(this.collumnscount);
                                    this.loadRows(cells, this.collumnscount, this.count);
                                }
                                
                                if (tmpCount == 1)
                                    this.count = 1;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Loads A1 through the given column and row in one call, then rewrites cells in place.
        /// Doubles stay as they are, and other values whose text parses as a date become short date
        /// strings.
        /// </summary>
        private void loadRows(ExcelCells c, int col, int row)
        {
            string col_name = this.ColNoToName(col);
            using (ExcelRange range = c.Range("A1", col_name + Convert.ToString(row)))
            {
                this.values = (object[,])range.Value();
                for (int i = 1; i <= this.values.GetLength(0); i++)
                {
                    for (int j = 1; j <= this.values.GetLength(1); j++)
                    {
                        object objValue = this.values[i, j];
                        if (objValue != null)
                        {
                            if (objValue is double)
                                this.values[i, j] = objValue;
                            else
                            {
                                DateTime value;
                                // Parsing and formatting use the thread culture, which inside the
                                // constructor's bookmark is Excel's UI culture.
                                if (DateTime.TryParse(objValue.ToString(), out value))
                                    this.values[i, j] = value.ToShortDateString();
                            }
                        }
                    }
                }
            }
        }
		#endregion

		#region ISource Members

		public string GetSourceName()
		{
			return string.Empty;
		}

		#region Nested Classes

        /// <summary>
        /// Turns a one-based column number into letters for at most two letters; a result outside
        /// A..Z for either letter gives "" or a single letter. For example, 3 gives "C", 26 gives
        /// "Z", 28 gives "AB", and 52 gives "AZ".
        /// </summary>
        public string ColNoToName(int colNo)
        {
            System.Text.ASCIIEncoding ascii = new System.Text.ASCIIEncoding();
            int div = 0, mod = 0, c1 = 0, size = 2;

            //Test Range
            if (colNo <= 0)
                return "";

            div = colNo / 26;
            mod = colNo % 26;

            // An exact multiple of 26 ends in Z, so one is borrowed from the first letter; for
            // example, 26 gives div = 64, which is dropped as out of range, and mod = 90, which is
            // 'Z'.
            if (mod == 0 && div != 0)
            {
                div = div + 64 - 1;
                mod = mod + 64 + 26;
            }
            else
            {
                div = div + 64;
                mod = mod + 64;
            }

            //Test Range
            if (div < 65 || div > 90)
                div = 0;
            if (mod < 65 || mod > 90)
                mod = 0;
            //Error
            if (div == 0 && mod == 0)
                return "";

            // With no first letter, only the second byte is decoded, giving a single letter.
            if (div == 0)
            {
                c1 = 1;
                size = 1;
            }
            if (mod == 0)
                size = 1;

            byte[] byteArray = new byte[] { Convert.ToByte(div), Convert.ToByte(mod) };
            return ascii.GetString(byteArray, c1, size);
        }
		/// <summary>
		/// Values from the first sheet row are cached on first use, and later calls return the same
		/// list. The call to GetExactRows(0) also resets firstrow to 1.
		/// </summary>
		public IEnumerable GetColumnNames()
		{
			if (this._columns == null)
			{
                this._columns = new System.Collections.Generic.List<string>();
                foreach(ISourceRow s in this.GetExactRows(0))
				{
					for(int i=0; i<collumnscount; i++)
					try 
					{
						this._columns.Add(s.GetColumnValue(i));
                    }
					catch(Exception) 
					{ 
						// On an exception, reading stops and collumnscount is set to i - 1.
						collumnscount = i - 1; 
						break; 
					}
					
					break;
				}
			}
			return this._columns;
		}
		
		/// <summary>
		/// FromRow is zero-based and is clamped to the range 1..count; for example, FromRow = 5
		/// with count = 3 starts at row 3.
		/// </summary>
		public IEnumerable GetExactRows(int FromRow)
		{
			int firstRow = FromRow + 1; // ничего не меняется, т.к. обратная совместимость с парсерами
			this.firstrow = firstRow < 1 ? 1 : firstRow > count ? count : firstRow;
			return this;
		}

		public IEnumerable GetRows()
		{
			this.firstrow = 1;
			return this;
		}

		/// <summary>
		/// The enumerator copies firstrow when it is created, so GetRows or GetExactRows must be
		/// called before the enumeration begins.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			return new Enumerator(this);
		}

		public OBVEVO.Common.CS.WordEnding ColumnTitle
		{
			get { return new OBVEVO.Common.CS.WordEnding("Столбец", "Столбца", "Столбцов"); } 
		}
		#endregion
		
		public string PrepareImportNote(DateTime time, SettingsBase settings, int irow)
		{
			// The file shows as an absolute path or as its name only, depending on the option; the
			// row number shown is first_line + irow.
			string filename = settings.options.OptWriteAbsolutePathForFile.Checked ? settings.file_name : Path.GetFileName(settings.file_name);
			return string.Format(
				"{0} Импортировано из {1}-й строки {2}-й страницы файла\r\n \"{3}\"", 
				time, settings.first_line+irow, settings.start_page, filename);
		}
		#endregion

		#region Implementation
		
		static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
		#endregion
	}

	/// <summary>
	/// Спецификация формата Excel XLS
	/// </summary>
	public class Specification : FileTypeSpecification
	{
		public Specification() : base(SourceType.XLS, "Excel файл (XLS)", "XLS;*.XLSX", "Excel файл XLS (*.xls, *.xlsx)")
		{
		}

		public override AbstractImporterBase CreateImporter(SettingsBase settings, IHomeBase home)
		{
			return null;
		}

		/// <summary>
		/// Building the batch opens the file in Excel at once, so Excel starts here.
		/// </summary>
		public override ISourceBatch CreateSourceBatch(SettingsBase settings)
		{
			return new TableConnection(settings.file_name);
		}
	}
}
