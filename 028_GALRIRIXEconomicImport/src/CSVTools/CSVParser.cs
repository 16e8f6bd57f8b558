using System;
using System.Collections.Generic;
using System.IO;

namespace GALRIRIX.Economic.Import.CSVTools
{
	public enum Delimiters : uint
	{
		/// <summary>
		/// EOF and EOL set the top bit (0x80000000), so they can never collide with ITEM, which is
		/// zero.
		/// </summary>
		EOF = 2147483648, //0x80000000
		EOL = 2147483904, //0x80000100
		ITEM = 0,
		INVALID = 4294967295 //0xffffffff
	}

	public struct CSVProperties	
	{
		public char Separator;
		public char Quotes;
		public bool DuplicateQuotes;
		public bool FirstRowColNames;
	}

	public class CSVReader
	{
		//Data:
		protected List<string> colNames = new List<string>();
        protected List<string> cells = new List<string>();
        protected List<uint> delimIndices = new List<uint>();
		protected TextReader sReader;
		protected CSVProperties prop;

		public int Columns
		{
			get{ return colNames.Count; }
		}
		public int Rows 
		{
            get
            {
                // With no column names there is no row width, so the reader reports zero rows even
                // if cells are cached.
                if (colNames.Count <= 0)
                    return 0;
                // Rows is cells divided by columns, e.g. 12 cells over 4 columns give 3 rows; a
                // remainder means the cache is torn, so it throws rather than rounding down.
                int r = cells.Count/colNames.Count;
                if (r * colNames.Count != cells.Count)
                    throw new CSVException("Number of cells is not multiply of number of columns!");
                return r;
            }
		}
		public CSVProperties Properties
		{
			get{ return prop; }
		}
		public string[] ColNames
		{
			get{ return colNames.ToArray(); }
		}
        public long InitialPosition { get; set; }
		///<summary>
		///Slow version of GetText(,)
		///</summary>
        public string[] GetRow(int row)
        {
            // Rows is recomputed here and again in the message, so a torn cache throws
            // CSVException before the row check.
            if (row >= this.Rows)
                throw new CSVException("Data row " + row.ToString() + " does not exist - > max is " + this.Rows.ToString());

            string[] r = new string[colNames.Count];
            for (int i = 0; i < colNames.Count; i++)
            {
                // Cells are stored row-major in one flat list: cell (row, i) sits at Columns * row
                // + i.
                r[i] = cells[colNames.Count * row + i];
            }
            return r;
        }

		///<summary>
		///Get Data inside a single cell by column name.
		///</summary>
		///<param name="row">Number of data row.</param>
		///<param name="col">Alphanumeric column name</param>
        public string GetText(int row, string col)
        {
            if( row >= this.Rows )
                throw new CSVException("Data row " + row.ToString() + " does not exist - > max is " + this.Rows.ToString());

		    // An unknown column name gives IndexOf -1, which is passed on unchanged to the numeric
		    // overload.
		    return GetText(row, colNames.IndexOf(col));
		}

		///<summary>
		///Get data inside single cell by column number - 0 based.
		///</summary>
		///<param name="row">Data row - 0 based</param>
		///<param name="col">Data column - 0 based</param>
		///<returns>trimmed data between defined separators</returns>
		public string GetText(int row, int col)
		{
			// The bounds test rejects negative indices and any index equal to or above Rows or
			// Columns.
			if( row < 0 || col < 0 || row >= this.Rows || col >= this.Columns )
				throw new CSVException("Cached Database index out of range: (maxR="+(this.Rows)+",maxC="+(this.Columns)+")");

			// This uses the same row-major layout as GetRow.
			return cells[this.Columns*row+col];
		}
	
		///<summary>
		///Close reader manually.
		///</summary>
		public void Close()
		{
			// This closes the underlying TextReader; the cached cells stay readable afterwards.
			sReader.Close();
		}
	}

	public class CSVReaderException : ApplicationException
	{
		public CSVReaderException(string message) : base(message) { }
	}

	public class CSVException : ApplicationException
	{
		public CSVException(string Info) : base(Info) { }
		public CSVException(string Info, Exception Inner) : base (Info, Inner) { }
	}
}
