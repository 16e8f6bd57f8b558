/*
 * Reads a delimited or fixed-width text file row by row and exposes each row through column
 * lookups. The constructor picks the text encoding from the settings, skips a matching byte order
 * mark, counts the lines, parses the first line as the header and rewinds to the data start.
 * GetRows and GetExactRows rewind again and enumerate ReadLine, which skips lines before
 * StartWithLineNumber and splits each remaining line with ParseLine. While a row is current, its
 * fields sit in m_items and GetColumnValue reads them. All reading goes through one StreamReader,
 * so two enumerations running at once would move the same stream position.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.IO;
using GALRIRIX.Economic.Import.CSVTools;
using OBVEVO.Common.CS;
namespace GALRIRIX.Economic.Import.CSV_AO
{
    public class CSVReader : IDisposable, ISourceRow, ISource
    {
        /// <summary>
        /// Single reader shared by line counting, header parsing and row enumeration; each pass
        /// first sets its base stream position to m_dataStart.
        /// </summary>
        private StreamReader m_file;
        /// <summary>
        /// Number of lines after the byte order mark, header line included, set once by Init.
        /// </summary>
        private int m_count;
        /// <summary>
        /// Byte offset just past the byte order mark, or 0 when the file does not start with the
        /// encoding's preamble.
        /// </summary>
        private long m_dataStart;

        /// <summary>
        /// Fields of the current row during enumeration; null before the first row and after
        /// GetRows finishes.
        /// </summary>
        private List<string> m_items;
        /// <summary>
        /// Fields of the first line, parsed once in the constructor; their count drives
        /// GetColumnNames.
        /// </summary>
        private List<string> m_headers;

        private char m_delimiter;

        /// <summary>
        /// When set, a run of adjacent delimiters counts as one, so a,,b gives two fields instead
        /// of three.
        /// </summary>
        private bool m_floodDelimiter;

        /// <summary>
        /// Quote character: text from it up to a closing quote that is followed by a delimiter is
        /// taken literally, delimiters included.
        /// </summary>
        private char m_limiterString;

        /// <summary>
        /// Fixed column width in characters; any nonzero value switches parsing from delimiters to
        /// fixed widths.
        /// </summary>
        private int m_widthColumn;

        /// <summary>
        /// 1-based line number, counted from the data start, of the first line ReadLine yields.
        /// </summary>
        private int m_startWithLineNumber;

        public char Delimiter { get { return m_delimiter; } private set { m_delimiter = value; } }
        public bool FloodDelimiter { get { return m_floodDelimiter; } private set { m_floodDelimiter = value; } }
        public char LimiterString { get { return m_limiterString; } private set { m_limiterString = value; } }
        public int WidthColumn { get { return m_widthColumn; } private set { m_widthColumn = value; } }
        public int StartWithLineNumber { get { return m_startWithLineNumber; } private set { m_startWithLineNumber = value; } }

        /// <summary>
        /// Includes the header line, since Init counts every line from the data start.
        /// </summary>
        public int Count { get { return this.m_count; } }

        public WordEnding ColumnTitle { get { return new WordEnding("Столбец", "Столбца", "Столбцов"); } }

        public string GetSourceName()
        {
            return string.Empty;
        }

        public string PrepareImportNote(DateTime time, SettingsBase settings, int irow)
        {
            return string.Empty;
        }

        /// <summary>
        /// Получение имен столбцов
        /// </summary>
        /// <returns>ArrayList</returns>
        public System.Collections.IEnumerable GetColumnNames()
        {
            // Names are 1-based positions, not header text: a three-field header gives "1", "2"
            // and "3".
            ArrayList result = new ArrayList();
            for (int icolumn = 0; icolumn < m_headers.Count; icolumn++)
                result.Add((icolumn + 1).ToString());
            return result;
        }

        /// <summary>
        /// Для перебора строк
        /// </summary>
        /// <returns>IEnumerable</returns>
        public System.Collections.IEnumerable GetRows()
        {
            // Rewind to the data start and drop buffered text so enumeration begins at the first
            // line after the byte order mark.
            m_file.BaseStream.Position = m_dataStart;
            m_file.DiscardBufferedData();
            // StartWithLineNumber is 1 after construction, so the header line comes back as the
            // first row unless GetExactRows has changed it.
            foreach (List<string> myList in ReadLine())
            {
                m_items = myList;
                // Yields the reader itself; callers must read the current row through
                // GetColumnValue before moving on, because the next step replaces m_items.
                yield return this;
            }
            m_items = null;
        }

        /// <summary>
        /// Для перебора с точной строки
        /// </summary>
        /// <param name="FromRow">счет по строке в Excel</param>
        /// <returns>IEnumerable</returns>
        public System.Collections.IEnumerable GetExactRows(int FromRow)
        {
            m_file.BaseStream.Position = m_dataStart;
            m_file.DiscardBufferedData();
            // Example: FromRow 1 sets the start to 2, skipping the first line. The value stays
            // set, so later GetRows calls skip the same lines.
            StartWithLineNumber = FromRow + 1;
            foreach (List<string> myList in ReadLine())
            {
                m_items = myList;
                yield return this;
                m_items = null;
            }
        }

        /// <summary>
        /// Получение значения столбца
        /// </summary>
        /// <param name="icolumn">Номер колонки</param>
        /// <returns></returns>
        public string GetColumnValue(int icolumn)
        {
            // Columns past the end of a short row read as an empty string instead of failing.
            if (icolumn > m_items.Count - 1)
                return string.Empty;
            else
                return m_items[icolumn];
        }

        /// <summary>
        /// Инициализация
        /// </summary>
        /// <param name="file">Файл, который надо открыть</param>
        /// <param name="properties">Свойства CSV файла</param>
        public CSVReader(string file, CSVProperties properties)
        {
            Encoding encoding = Encoding.Default;

            if (properties.Encoding != null && properties.Encoding.Length > 0)
            {
                // With a colon, the part before it is parsed as a code page number, e.g. "65001:
                // UTF-8" gives code page 65001; int.Parse throws if that part is not a number.
                string[] columns = properties.Encoding.Split(new char[] { ':' });
                if (columns.Length == 1)
                {
                    // The checks run in order and a later match overwrites an earlier one; a name
                    // matching none of them keeps Encoding.Default.
                    string Name = properties.Encoding.ToLower();
                    if (Name.IndexOf("ansi") >= 0)
                        encoding = Encoding.Default;

                    if (Name.IndexOf("utf-8") >= 0)
                        encoding = Encoding.UTF8;

                    if (Name.IndexOf("utf-7") >= 0)
                        encoding = Encoding.UTF7;

                    if (Name.IndexOf("utf-32") >= 0)
                        encoding = Encoding.UTF32;

                    if (Name.IndexOf("ascii") >= 0)
                        encoding = Encoding.ASCII;

                    if (Name.IndexOf("unicode") >= 0)
                        encoding = Encoding.Unicode;

                    if (Name.IndexOf("cp866") >= 0)
                        encoding = Encoding.GetEncoding(866);

                    if (Name.IndexOf("cp1251") >= 0)
                        encoding = Encoding.GetEncoding(1251);
                }
                else
                {
                    encoding = Encoding.GetEncoding(int.Parse(columns[0]));
                }
            }

            // The file check comes after encoding selection, so an unknown code page fails before
            // a missing file is reported.
            if (!File.Exists(file))
                throw new Exception("File not found");
            
            var preamble = encoding.GetPreamble();

            m_file = new StreamReader(file, encoding);
            // Compare the file's first bytes with the encoding's byte order mark and rewind to 0
            // on the first mismatch so no data byte is skipped. Example: the UTF-8 mark is EF BB
            // BF, so a file starting with it gets m_dataStart 3.
            for (int i = 0; i < preamble.Length; i++)
            {
                if (preamble[i] != m_file.BaseStream.ReadByte())
                {
                    m_file.BaseStream.Position = 0;
                    break;
                }
            }
            m_dataStart = m_file.BaseStream.Position;

            // Init counts every line, the header included, and leaves the position after the byte
            // order mark.
            Init();

            // These settings must be in place before the header is parsed, because ParseLine reads
            // them.
            FloodDelimiter = properties.FloodDelimiter;
            LimiterString = properties.EndString;
            Delimiter = properties.Delimiter;
            WidthColumn = properties.WidthColumn;
            StartWithLineNumber = 1;
            // An empty file yields a null line, turned into an empty string, which gives an empty
            // header list.
            m_headers = ParseLine(m_file.ReadLine() ?? string.Empty);
            
            // The reader buffers text ahead of the stream. Without the discard, later ReadLine
            // calls would return that buffered text instead of starting over after the byte order
            // mark.
            m_file.BaseStream.Position = m_dataStart;
            m_file.DiscardBufferedData();
            
            
        }

        /// <summary>
        /// Подсчет количества строк в файле
        /// </summary>
        private void Init()
        {
            // Counts from the data start so the byte order mark is not read as text; a last line
            // without a newline still counts.
            var line = 0;
            m_file.BaseStream.Position = m_dataStart;
            while (!m_file.EndOfStream)
            {
                var readLine = m_file.ReadLine();
                if (readLine != null) line++;
            }

            m_file.BaseStream.Position = m_dataStart;
            this.m_count = line;
        }

        /// <summary>
        /// Реализация интерфейса IDisposable
        /// </summary>
        public void Dispose()
        {
            // Closes the file; the reader cannot be enumerated after this.
            if (m_file != null)
                m_file.Dispose();
            if (m_items != null)
                m_items = null;
        }

        /// <summary>
        /// Считываем заголовок
        /// </summary>
        /// <returns>List<string></returns>
        public System.Collections.Generic.IEnumerable<string> ReadHeader()
        {
            return m_headers;
        }

        /// <summary>
        /// Делит текст по столбцам, если указано ширина столбца
        /// </summary>
        /// <param name="massResultFill">Список столбцов с файла </param>
        /// <param name="str">строка из файла</param>
        private void ParseForStaticWidthColumn(List<string> massResultFill, string str)
        {
            int j;
            StringBuilder temp = new StringBuilder();
            // Cuts the line every WidthColumn characters and trims each piece. Example: width 3
            // and "ab cd " give "ab" and "cd".
            for (j = 0; j < str.Length; j++)
            {
                temp.Append(str[j]);

                if (((j + 1) % WidthColumn == 0) && (j != 0))
                {
                    massResultFill.Add(temp.ToString().Trim());
                    temp.Length = 0;
                }
            }
        }

        /// <summary>
        /// Делит текст по столбцам, если есть разделитель
        /// </summary>
        /// <param name="massResultFill">Список столбцов с файла </param>
        /// <param name="str">строка из файла</param>
        private void ParseForDelimiter(List<string> massResultFill, string str)
        {
            // Quoted fields end at a quote followed by a delimiter, and two quotes inside a quoted
            // field add one quote. Example with , and ": a,"b,""c""",d gives a, b,"c" and d.
            StringBuilder temp = new StringBuilder();
            for (int i = 0; i < str.Length; i++)
            {
                if (LimiterString == str[i])
                {
                    i++;
                    while (true)
                    {
                        // The inner scan stops at the last character or at a closing quote
                        // directly followed by a delimiter; i is left on that quote, so the next
                        // outer step reaches the delimiter and ends the field.
                        if (str.Length - 1 <= i || (str[i] == LimiterString && (str[i + 1]) == Delimiter))
                        {
                            // Clamp so that str[i] below stays in range when the quoted text runs
                            // to the end of the line.
                            i = Math.Min(i, str.Length - 1);
                            break;
                        }

                        if (str[i] == LimiterString && str[i + 1] == LimiterString)
                        {
                            temp.Append(LimiterString);
                            i++;
                        }
                        else
                        {
                            temp.Append(str[i]);
                        }
                        i++;
                    }

                }
                else
                {
                    // Delimiters outside quotes are separators, not text.
                    if (str[i] != Delimiter) 
                    {
                        temp.Append(str[i]);
                    }

                }

                // A field ends at each delimiter and at the last character, so a trailing
                // delimiter adds no empty field and an empty line gives no fields.
                if (str[i] == Delimiter || str.Length - 1 == i)
                {
                    // With FloodDelimiter, a delimiter followed by another delimiter is passed
                    // over and only the last of the run closes the field. Example: a,,b gives a
                    // and b instead of a, an empty field and b.
                    if (FloodDelimiter && i + 1 <= str.Length - 1)
                    {
                        if (str[i + 1] == Delimiter)
                        {
                            continue;
                        }
                    }
                    massResultFill.Add(temp.ToString());
                    temp.Length = 0;
                }
            }
        }

        /// <summary>
        /// Перераспределение текста по столбцам
        /// </summary>
        /// <param name="m_str">Значение столбца</param>
        /// <returns>List<string></returns>
        private List<string> ParseLine(string m_str)
        {
            List<string> massResultFill = new List<string>();
            // Fixed width takes precedence: any nonzero WidthColumn ignores the delimiter and
            // quote settings.
            if (WidthColumn != 0)
            {
                ParseForStaticWidthColumn(massResultFill, m_str);
            }
            else
            {
                ParseForDelimiter(massResultFill, m_str);
            }
            return massResultFill;
        }

        /// <summary>
        /// Считывает строчку
        /// </summary>
        /// <returns>List<string></returns>
        public IEnumerable<List<string>> ReadLine()
        {
            StringBuilder m_str = new StringBuilder();
            // Line numbers start at 1 at the data start, matching the numbering of
            // StartWithLineNumber.
            int line = 1;
            while (!m_file.EndOfStream)
            {
                m_str.Length = 0;
                // Lines before the start are still read to keep the count right; since this is an
                // iterator, each kept line is parsed only when the caller asks for the next row.
                m_str.Append(m_file.ReadLine());
                if (line >= StartWithLineNumber)
                {
                    yield return ParseLine(m_str.ToString());
                }
                line++;
            }
        }
    }
}
