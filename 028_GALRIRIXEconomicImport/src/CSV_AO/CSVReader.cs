/*
 * Reads a text file in a configured encoding and skips a matching byte order mark. Each line is
 * split into columns, either by fixed width or by a delimiter with a quote character. The
 * constructor counts all lines, splits the first line as the header, and rewinds to the data
 * start. GetRows and GetExactRows then rewind the one shared StreamReader and lazily yield the
 * reader itself, with the current line's columns held in datastring for GetColumnValue. Every
 * enumeration reuses that stream and that row field.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using GALRIRIX.Economic.Import.CSVTools;
using log4net;
using System.Collections;
using OBVEVO.Common.CS;
namespace GALRIRIX.Economic.Import.CSV_AO
{
    /// <summary>
    /// CSVReader for reading CSV files.
    /// can work with non-standard configurations (width column e.t.c.)
    /// </summary>
    public class CSVReader:IDisposable, ISourceRow, ISource
    {
        /// <summary>
        /// Total line count after the byte order mark, taken once in the constructor; it includes
        /// the header line and any lines that StartWithLineNumber skips.
        /// </summary>
        private int roset = 0;
        /// <summary>
        /// Stream position of the first data byte, after any byte order mark that was skipped.
        /// </summary>
        private long dataStart = 0;
        /// <summary>
        /// Init reader.
        /// </summary>
        /// <param name="file">Full Path to file</param>
        /// <param name="properties">Properties for reading file.</param>
        public CSVReader(string file, CSVProperties properties)
        {
            System.Text.Encoding encoding = System.Text.Encoding.Default;
            if (properties.Encoding != null)
            {
                if (properties.Encoding.Length > 0)
                {

                    string[] encodingArray = properties.Encoding.Split(':');
                    if (encodingArray.Length == 1)
                    {
                        // Every test runs, so when several substrings occur the last match wins; a
                        // value containing both utf-8 and unicode ends as Encoding.Unicode.
                        string e = properties.Encoding.ToLower();
                        if (e.IndexOf("ansi") >= 0) {encoding = System.Text.Encoding.Default;}
                        if (e.IndexOf("utf-8") >= 0) { encoding = System.Text.Encoding.UTF8; }
                        if (e.IndexOf("utf-7") >= 0) { encoding = System.Text.Encoding.UTF7; }
                        if (e.IndexOf("utf-32") >= 0) { encoding = System.Text.Encoding.UTF32; }
                        if (e.IndexOf("ascii") >= 0) { encoding = System.Text.Encoding.ASCII; }
                        if (e.IndexOf("unicode") >= 0) { encoding = System.Text.Encoding.Unicode; }
                        if (e.IndexOf("cp866") >= 0) { encoding = System.Text.Encoding.GetEncoding(866); }
                        if (e.IndexOf("cp1251") >= 0) { encoding = System.Text.Encoding.GetEncoding(1251); }
                        

                    }
                    else if (encodingArray.Length > 1)
                    {
                        // A value with a colon is read as code page then name, so "65001: UTF-8"
                        // gives GetEncoding(65001); int.Parse throws if the part before the colon
                        // is not an integer.
                        encoding = System.Text.Encoding.GetEncoding(int.Parse(encodingArray[0]));
                    }

                }
            }
            if (!File.Exists(file)){
                throw new Exception("File not found");
            }

            // The preamble is compared byte by byte with the file start; on the first mismatch, or
            // a file too short (ReadByte gives -1), the stream returns to byte 0 so no data byte
            // is lost.
            byte[] pr = encoding.GetPreamble();
            this.fi = new StreamReader(file, encoding);
            

            for (int i = 0; i < pr.Length; i++)
            {
                if (pr[i] != fi.BaseStream.ReadByte())
                {
                    fi.BaseStream.Position = 0;
                    break;
                }
            }
            dataStart = fi.BaseStream.Position;

            // Count_Line moves the position back to the data start, so the stream is read again from its start.
            Count_Line();
            
            this.FloodDelimiter = properties.FloodDelimiter;
            this.LimiterString = properties.EndString;
            this.Delimiter = properties.Delimiter;
            this.WidthColumn = properties.WidthColumn;
            // Fixed at 1 here, so the header row is the file's first line; GetExactRows changes it
            // later. properties.StartWithLineNumber is not read: the wizard applies it as its
            // first line and reads from there with GetExactRows.
            this.StartWithLineNumber = 1;

            // The header uses the same splitting as data rows, so an empty first line gives no
            // columns and no column names.
            this.colheads = ReadLine(fi.ReadLine() ?? string.Empty);
            fi.BaseStream.Position = dataStart;
            fi.DiscardBufferedData();


        }
        public int Count { 
            get 
            {
                return this.roset;
            } 
        }
        public OBVEVO.Common.CS.WordEnding ColumnTitle {
            get {
                return new OBVEVO.Common.CS.WordEnding("Столбец", "Столбца", "Столбцов");
            } 
        }
        public string GetSourceName()
        {
            return string.Empty;
        }
        public string PrepareImportNote(DateTime time, SettingsBase settings, int irow)
        {
            return string.Empty;
        }
        /// <summary>
        /// Names are the 1-based column positions of the header, not its text: a three-column
        /// header yields "1", "2", "3".
        /// </summary>
        public System.Collections.IEnumerable GetColumnNames()
        {
            ArrayList res = new ArrayList();
            for (int i = 0; i < this.colheads.Count; i++)
            {
                res.Add((i + 1).ToString());
            }
            return res;
        }
        /// <summary>
        /// As an iterator, the rewind runs only when enumeration starts, and it reads from the
        /// current StartWithLineNumber, which keeps whatever the last GetExactRows set.
        /// </summary>
        public System.Collections.IEnumerable GetRows()
        {
            this.fi.BaseStream.Position = dataStart;
            this.fi.DiscardBufferedData();
            foreach (var item in ReadLine())
            {
                    this.datastring = item;
                    // The reader itself is yielded, so column values must be taken before moving
                    // on; datastring is cleared afterwards.
                    yield return this;
                    this.datastring = null;
            }
        }
        /// <summary>
        /// Get rows form specified row
        /// </summary>
        public System.Collections.IEnumerable GetExactRows(int FromRow)
        {
            // The rewind also drops the text buffered by an earlier read.
            this.fi.BaseStream.Position = dataStart;
            this.fi.DiscardBufferedData();
            // FromRow lines are skipped: FromRow = 2 sets the start to 3, so reading begins at the
            // third line; the value persists for later GetRows calls.
            this.StartWithLineNumber = FromRow + 1;

            foreach (var item in ReadLine())
            {
                    this.datastring = item;
                    yield return this;
                    this.datastring = null;
            }
        }
        public string GetColumnValue(int icolumn)
        {
            // An index past the row's last column gives an empty string for short rows; datastring
            // is set only during an enumeration, so outside one it is null.
            if (icolumn > datastring.Count - 1) return string.Empty;
                return datastring[icolumn];
        }
        /// <summary>
        /// Reads the lines of the file starting with StartWithLineNumber and splits them into columns.
        /// </summary>
        /// <returns>Columns of each line.</returns>
        public IEnumerable<List<string>> ReadLine()
        {
            StringBuilder sb = new StringBuilder();
            // Numbering restarts at 1 on each call; earlier lines are still read so the count
            // stays in step with the stream.
            int currentline = 1;
            while (!fi.EndOfStream)
            {
                sb.Length = 0;
                sb.Append(fi.ReadLine());
                if (currentline >= StartWithLineNumber) yield return ReadLine(sb.ToString());
                currentline++;
              
            }
        }
        /// <summary>
        /// Get columns header.
        /// </summary>
        public IEnumerable<string> ReadHeader()
        {
            return colheads;
        }

        #region Dispose

        public void Dispose()
        {
            if (fi != null)
                fi.Dispose();
            if (datastring != null)
                datastring = null;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Counts every line from the data start to the end, blank ones included, since ReadLine
        /// returns an empty string for them.
        /// </summary>
        private void Count_Line()
        {
            int tmpi = 0;
            fi.BaseStream.Position = dataStart;
            while (!fi.EndOfStream)
            {


                if(fi.ReadLine()!=null)
                {
                    tmpi++;
                }
            }
            fi.BaseStream.Position = dataStart;
            this.roset = tmpi;
        }

        /// <summary>
        /// Fixed-width split: each WidthColumn characters become one trimmed column. With width 3,
        /// "ab cdefg" gives "ab" and "cde"; the shorter tail "fg" is not added.
        /// </summary>
        private void ReadLine(List<string> columns, string data)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < data.Length; i++)
            {
                sb.Append(data[i]);
                if ((i + 1) % WidthColumn == 0  && i != 0)
                {
                    columns.Add(sb.ToString().Trim());
                    sb.Length = 0;
                    continue;
                }

            }
        }
        /// <summary>
        /// Delimited split with LimiterString as the quote. For "a,b",c with comma and double
        /// quote, the quoted text is copied up to the quote before a comma, that comma ends the
        /// field, and the result is a,b and c.
        /// </summary>
        private void ReadLine2(List<string> col,string data)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < data.Length; i++)
            {
                if (LimiterString == data[i])
                {
                    for (i = i + 1; ; i++)
                    {
                        //sometimes smbd does not close conditional field
                        if (data.Length - 1 <= i) { i = data.Length - 1; break; }
                        // Inside quotes, a doubled quote adds one quote and skips its pair; a
                        // quote followed by the delimiter stops with i on that quote. A quoted
                        // last field stops at the line end, so its closing quote is not copied.
                        if (data[i] == LimiterString && data[i + 1] == Delimiter) break;
                        if (data[i] == LimiterString && data[i + 1] == LimiterString) {sb.Append(LimiterString);i++; }
                        else sb.Append(data[i]);
                    }
                }
                else if(data[i] != Delimiter)
                    sb.Append(data[i]);
                // A field is emitted at each delimiter and at the last character: a,,b gives a, an
                // empty field and b, while a trailing delimiter adds no empty field.
                if (data[i] == Delimiter || data.Length - 1 == i)
                {
                    // With FloodDelimiter, a delimiter followed by another is passed over without
                    // emitting, so a,,b gives only a and b.
                    if (FloodDelimiter)
                    {
                        if (!(i + 1 > data.Length - 1))
                        {
                            if (data[i + 1] == Delimiter)
                            {
                                continue;
                            }
                        }
                    }

                    {
                        col.Add(sb.ToString());
                        sb.Length = 0;
                    }
                }
            }
        }
        private List<string> ReadLine(string data)
        {
                List<string> res = new List<string>();
                // A nonzero WidthColumn selects fixed-width splitting; zero selects delimiter and
                // quote splitting.
                if (WidthColumn != 0)
                {   
                    ReadLine(res,data);
                }
                else
                {
                    ReadLine2(res, data);
                }
                return res;
        }
        #endregion

        #region Fields/Propertys
        StreamReader fi;
        private List<string> colheads;
        private List<string> datastring;
        public char Delimiter { get; private set; }
        public bool FloodDelimiter { get; private set; }
        public char LimiterString { get; private set; }
        public int WidthColumn { get; private set; }
        public int StartWithLineNumber { get; private set; }
        #endregion


    }
}
