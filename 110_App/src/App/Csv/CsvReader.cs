/*
 * Reads a delimited or fixed-width text file and exposes one parsed line at a time through the
 * shared currentRecord field, which callers read with LabelFor while an Items2 or Items(int)
 * enumeration rests on that line. The constructor picks an encoding, skips a matching byte-order
 * mark, counts lines, caches the parsed first line as headers and rewinds to dataStart.
 * ReadRecordLines yields parsed lines from the reader's current position, and Parse splits each
 * line by fixed width when FixedWidth is nonzero or by quote-aware delimiters otherwise.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using App.CreditorDemands;
using App.Import2;
using App.Resources;
using PersonalPropertyReports;

namespace App.Csv
{
    public class CsvReader : IDisposable, ILabelProvider, IItemSet
    {
        private StreamReader reader;

        private int lineCount;

        /// <summary>
        /// Byte offset just past a matched byte-order mark, or 0; every rewind returns here so the
        /// mark is not read as text.
        /// </summary>
        private long dataStart;

        /// <summary>
        /// Null between yields and outside enumeration, so LabelFor works only while a yielded
        /// record is current.
        /// </summary>
        private List<string> currentRecord;

        private List<string> first_line_values_cache;

        public char Delimiter { get; private set; }

        public bool CollapseDelimiters { get; private set; }

        public char Quote { get; private set; }

        public int FixedWidth { get; private set; }

        /// <summary>
        /// ReadRecordLines treats this as the 1-based number of the first line it yields; the
        /// constructor sets 1, so every line is yielded.
        /// </summary>
        public int LinesPerRecord { get; private set; }

        /// <summary>
        /// Includes the header line and blank lines, as counted by CalculateRows.
        /// </summary>
        public int Count => lineCount;

        public PluralForm Owner => new PluralForm(StringTable.dmU(), StringTable.dmu(), StringTable.dmV());

        public string Label()
        {
            return "";
        }

        public string Format(DateTime date, Document2 mode, int forward)
        {
            return "";
        }

        /// <summary>
        /// One column number per header value, counting from 1: a header "a,b,c" gives "1", "2",
        /// "3".
        /// </summary>
        public IEnumerable Items()
        {
            ArrayList arrayList = new ArrayList();
            for (int i = 0; i < first_line_values_cache.Count; i++)
            {
                arrayList.Add((i + 1).ToString());
            }
            return arrayList;
        }

        /// <summary>
        /// Does not rewind: after construction it starts at the header line, and once the stream is
        /// used up later calls yield nothing.
        /// </summary>
        public IEnumerable Items2()
        {
            foreach (List<string> item in ReadRecordLines())
            {
                currentRecord = item;
                yield return this;
                currentRecord = null;
            }
        }

        /// <summary>
        /// A start of n skips n lines before the first yielded record, since LinesPerRecord is set
        /// to n + 1. Position is set back to the data start and the reader's buffered data is discarded.
        /// </summary>
        public IEnumerable Items(int start)
        {
            // Runs on the first MoveNext, since this is an iterator; the buffer is discarded
            // because the StreamReader has already read ahead of the old position.
            reader.BaseStream.Position = dataStart;
            reader.DiscardBufferedData();
            int linesPerRecord = LinesPerRecord;
            LinesPerRecord = start + 1;
            try
            {
                foreach (List<string> item in ReadRecordLines())
                {
                    currentRecord = item;
                    yield return this;
                    currentRecord = null;
                }
            }
            finally
            {
                // Also runs when the enumerator is disposed early, such as on a break out of
                // foreach.
                LinesPerRecord = linesPerRecord;
            }
        }

        public string LabelFor(int row)
        {
            // Columns past a short record's end read as empty; a negative row is not handled here.
            if (row > currentRecord.Count - 1)
            {
                return string.Empty;
            }
            return currentRecord[row];
        }

        public CsvReader(string inputFile, ReaderOptions options)
        {
            Encoding encoding = Encoding.Default;
            if (options.EncodingName != null && options.EncodingName.Length > 0)
            {
                // A name with ':' is read as a numeric code page before the colon, and int.Parse
                // throws if that is not a number. Otherwise every marker test runs on the
                // lowercased name, so the last match in this order wins.
                string[] array = options.EncodingName.Split(':');
                if (array.Length == 1)
                {
                    string text = options.EncodingName.ToLower();
                    if (text.IndexOf(StringTable.dmW()) >= 0)
                    {
                        encoding = Encoding.Default;
                    }
                    if (text.IndexOf(StringTable.nk()) >= 0)
                    {
                        encoding = Encoding.UTF8;
                    }
                    if (text.IndexOf(StringTable.dmw()) >= 0)
                    {
                        encoding = Encoding.UTF7;
                    }
                    if (text.IndexOf(StringTable.dmX()) >= 0)
                    {
                        encoding = Encoding.UTF32;
                    }
                    if (text.IndexOf(StringTable.dmx()) >= 0)
                    {
                        encoding = Encoding.ASCII;
                    }
                    if (text.IndexOf(StringTable.dmY()) >= 0)
                    {
                        encoding = Encoding.Unicode;
                    }
                    if (text.IndexOf(StringTable.dmy()) >= 0)
                    {
                        encoding = Encoding.GetEncoding(866);
                    }
                    if (text.IndexOf(StringTable.dmZ()) >= 0)
                    {
                        encoding = Encoding.GetEncoding(1251);
                    }
                }
                else
                {
                    encoding = Encoding.GetEncoding(int.Parse(array[0]));
                }
            }
            if (!File.Exists(inputFile))
            {
                throw new Exception(StringTable.dmz());
            }
            // On the first byte that differs from the preamble, including ReadByte's -1 at end of
            // file, the stream goes back to 0; on a full match it stays past the mark.
            byte[] preamble = encoding.GetPreamble();
            reader = new StreamReader(inputFile, encoding);
            for (int i = 0; i < preamble.Length; i++)
            {
                if (preamble[i] != reader.BaseStream.ReadByte())
                {
                    reader.BaseStream.Position = 0L;
                    break;
                }
            }
            dataStart = reader.BaseStream.Position;
            // Delimiter, Quote and LinesPerRecord must be set before the header is parsed below;
            // FixedWidth is left at 0, so the header goes through ParseDecorated.
            CalculateRows();
            CollapseDelimiters = options.CollapseDelimiters;
            Quote = options.Quote;
            Delimiter = options.Delimiter;
            LinesPerRecord = 1;
            // The first line is parsed here to serve as headers. An empty file gives an empty line
            // to Parse.
            first_line_values_cache = Parse(reader.ReadLine() ?? string.Empty);
            // Reading the header moved the stream and filled the reader's buffer, so both are
            // reset for the next enumeration.
            reader.BaseStream.Position = dataStart;
            reader.DiscardBufferedData();
        }

        public void Dispose()
        {
            reader?.Dispose();
            if (currentRecord != null)
            {
                currentRecord = null;
            }
        }

        private void CalculateRows()
        {
            int num = 0;
            reader.BaseStream.Position = dataStart;
            while (!reader.EndOfStream)
            {
                if (reader.ReadLine() != null)
                {
                    num++;
                }
            }
            reader.BaseStream.Position = dataStart;
            lineCount = num;
        }

        /// <summary>
        /// Returns the cached list itself, so a caller's changes also change what Items() counts.
        /// </summary>
        public IEnumerable<string> GetHeaders()
        {
            return first_line_values_cache;
        }

        /// <summary>
        /// With FixedWidth 3, "ab cd e" gives "ab" and "cd"; characters after the last full chunk,
        /// here "e", are not added.
        /// </summary>
        private void ParseFixedWidth(List<string> values, string line)
        {
            StringBuilder stringBuilder = new StringBuilder();
            for (int i = 0; i < line.Length; i++)
            {
                stringBuilder.Append(line[i]);
                if ((i + 1) % FixedWidth != 0 || i == 0)
                {
                    continue;
                }
                values.Add(stringBuilder.ToString().Trim());
                stringBuilder.Length = 0;
            }
        }

        /// <summary>
        /// A field starting with Quote is read up to a quote followed by a delimiter or the line
        /// end, and a doubled quote inside becomes one: with Quote '"' and Delimiter ',', the line
        /// "a""b",c gives a"b and c.
        /// </summary>
        private void ParseDecorated(List<string> values, string line)
        {
            StringBuilder stringBuilder = new StringBuilder();
            for (int i = 0; i < line.Length; i++)
            {
                if (Quote == line[i])
                {
                    i++;
                    while (true)
                    {
                        // Leaves i on the closing quote so the next outer pass meets the delimiter
                        // and ends the field; at the line end i is clamped to the last index.
                        if (line.Length - 1 <= i || (line[i] == Quote && line[i + 1] == Delimiter))
                        {
                            i = Math.Min(i, line.Length - 1);
                            break;
                        }
                        if (line[i] == Quote && line[i + 1] == Quote)
                        {
                            stringBuilder.Append(Quote);
                            i++;
                        }
                        else
                        {
                            stringBuilder.Append(line[i]);
                        }
                        i++;
                    }
                }
                else if (line[i] != Delimiter)
                {
                    stringBuilder.Append(line[i]);
                }
                // A field ends at a delimiter or the last character: "a,,b" gives a, an empty
                // field and b, a trailing delimiter adds no empty field, and an empty line gives
                // none.
                if (line[i] != Delimiter && line.Length - 1 != i)
                {
                    continue;
                }
                // A delimiter directly followed by another ends no field, so with collapsing
                // "a,,b" gives a and b.
                if (CollapseDelimiters && i + 1 <= line.Length - 1)
                {
                    if (line[i + 1] == Delimiter)
                    {
                        continue;
                    }
                }
                values.Add(stringBuilder.ToString());
                stringBuilder.Length = 0;
            }
        }

        private List<string> Parse(string line)
        {
            List<string> list = new List<string>();
            if (FixedWidth != 0)
            {
                ParseFixedWidth(list, line);
            }
            else
            {
                ParseDecorated(list, line);
            }
            return list;
        }

        public IEnumerable<List<string>> ReadRecordLines()
        {
            StringBuilder lineString = new StringBuilder();
            int currentLineNumber = 1;
            while (!reader.EndOfStream)
            {
                lineString.Length = 0;
                lineString.Append(reader.ReadLine());
                if (currentLineNumber >= LinesPerRecord)
                {
                    yield return Parse(lineString.ToString());
                }
                else
                {
                    currentLineNumber++;
                }
            }
        }
    }
}
