/*
 * Reads a semicolon-separated file whose first line is a header of three or five known column
 * names, then returns one record at a time as an ArrayList of field values. Open must succeed
 * before ReadRecord is called, because it creates the stream and the header list that ReadRecord
 * uses to size and check every record. ReadRecord parses character by character, so quoted fields
 * may hold separators and line breaks. It returns null both at end of data and on a malformed
 * record, and only Error tells the two apart.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using App.Resources;
namespace App.Appointments
{
    [ComVisible(true)]
    public class CsvReader
    {
        #region = private members =
        private string _filename;
        /// <summary>
        /// Line counter used in error messages. Open sets it to 1 for the header and ReadRecord
        /// adds one per record, so it matches the file line only while no field spans lines.
        /// </summary>
        public int lineNumber;
        private StreamReader _streamReader;
        /// <summary>
        /// Number of records ReadRecord has started, exposed as RecordCount. Open resets it, and a
        /// record that later fails the field-count check is still counted.
        /// </summary>
        private long _currentLine = 0;
        private ArrayList _HeaderFields;
        /// <summary>
        /// Message of the latest failure. It is never cleared on a later success, so it only means
        /// something right after a false or null result.
        /// </summary>
        private string _lastError;
        public const char FieldSeparator = ';';
        public const char QuoteChar = '"';
        #endregion
        #region = constructor =
        public CsvReader(string fileName)
        {
            _filename = fileName;
            _lastError = null;
        }
        #endregion
        
        #region = internal methods =
        public long RecordCount
        {
            get { return _currentLine; }
        }

        /// <summary>
        /// Strips one pair of surrounding quotes, so "abc" in quotes becomes abc. A lone quote
        /// character both starts and ends with a quote, so Substring gets a length of -1 and
        /// throws, which Open's catch turns into the invalid-file error.
        /// </summary>
        private string RemoveQualifier(string val)
        {
            string value;
            if (val.StartsWith("\"") && val.EndsWith("\""))
                value = val.Substring(1, val.Length - 2);
            else
                value = val;
            return value;
        }

        public string Error()
        {
            return _lastError;
        }
        public bool Open()
        {
            try
            {
                // Decodes with the system default code page, without byte-order-mark detection,
                // through a 32 KB buffer.
                _streamReader = new StreamReader(_filename, Encoding.Default, false, 32768);
                lineNumber = 1;
                _currentLine = 0;
                _HeaderFields = new ArrayList();

                string firstLine = _streamReader.ReadLine();
                // An empty file has no header line, so it is rejected and the stream is closed at
                // once.
                if (firstLine == null)
                {
                    _lastError = CResources._InvalidCSVFileError;
                    Close();
                    return false;
                }
                
                _currentLine = 0;
                // Header cells are split on the separator alone and quotes are not honoured here,
                // so a header name cannot contain a semicolon.
                string[] header = firstLine.Split(new char[] { FieldSeparator });
                for (int i = 0; i < header.Length; i++)
                {
                    string val = header[i];
                    val = RemoveQualifier(val);

                    // Every header cell must equal one of these nine column names after quote
                    // removal, and any other value rejects the file.
                    switch (val)
                    {
                        case CPDFlatNotationPart.Schema:
                        case CPDFlatNotationPart.Type_DocType:
                        case CPDFlatNotationPart.Type_PseudoDocType1:
                        case CPDFlatNotationPart.ID:
                        case CPDFlatNotationPart.ID_PseudoDoc1:
                        case CPDFlatNotationPart.ParentID:
                        case CPDFlatNotationPart.ParentID_PseudoDoc1:
                        case CPDFlatNotationPart.Index:
                        case CPDFlatNotationPart.Versions:
                            break;
                        default:
                            _lastError = CResources._InvalidCSVFileError;
                            return false;
                    }

                    _HeaderFields.Add(val);
                }

                // Only three or five columns are accepted, so four valid names still fail.
                // Duplicate names are not detected and count toward the total.
                if (_HeaderFields.Count != 5 && _HeaderFields.Count != 3)
                {
                    _lastError = CResources._InvalidCSVFileError;
                    return false;
                }
            }
            catch (Exception)
            {
                // Any exception, such as a missing file or a throwing Substring, becomes the same
                // invalid-file error.
                _lastError = CResources._InvalidCSVFileError;
                return false;
            }
            return true;
        }


        public void Close()
        {
            if (_streamReader != null)
            {
                _streamReader.Close();
                // The header is dropped only if a stream was open, so ReadRecord needs another
                // Open afterwards.
                _HeaderFields = null;
            }
            _streamReader = null;
        }
        /// <summary>
        /// Reads a line from the CSV file, parsing it into its component parts.
        /// </summary>
        /// <returns>
        /// An array of Strings that contain the CSV file field values from the 
        /// current line or <b>null</b> if there are no more lines left to be read.
        /// </returns>
        public ArrayList ReadRecord()
        {
            new StringBuilder();
            // Capacity comes from the header, so ReadRecord needs a prior successful Open.
            ArrayList fieldsArray = new ArrayList(_HeaderFields.Count);

            try
            {
                // Peek returning -1 means nothing is left, so this null is the normal end of data
                // rather than an error.
                if (_streamReader.Peek() == -1)
                {
                    return null;
                }
                _currentLine++;
                // Counts the characters taken into the current field, where zero marks the field
                // start. A quote there opens a quoted field, and a separator there yields a null
                // field. After a separator it is set to -1 so the increment at the loop bottom
                // brings it back to zero.
                int nextFieldIndex = 0;
                StringBuilder fieldBuffer = new StringBuilder();
                bool inQuote = false;
                bool hasMetQualifier = false;
                lineNumber++;

                while (true)
                {
                    int tmpChar = _streamReader.Read();
                    if (tmpChar == -1)
                    {
                        break;
                    }

                    char CurrentChar = (char)tmpChar;

                    // Quote characters are never copied into a field. The opening quote sets
                    // inQuote, a later quote inside it only marks that a closing quote was seen,
                    // and a quote in an unquoted field is dropped.
                    if (CurrentChar == QuoteChar)
                    {
                        // miet qualifier
                        if (nextFieldIndex == 0)
                        {
                            inQuote = true;
                            hasMetQualifier = false;
                        }
                        else if (inQuote)
                        {
                            hasMetQualifier = true;
                        }
                        else if (hasMetQualifier)
                        {
                            fieldBuffer.Append('"');
                            hasMetQualifier = false;
                        }
                    }
                    else if (CurrentChar == FieldSeparator) // meet delimiter
                    {
                        // Inside quotes a separator is kept as text until a closing quote has been
                        // seen, and after that it ends the field. For example, "x;y";z with quotes
                        // gives the fields x;y and z.
                        if (inQuote)
                        {
                            if (hasMetQualifier)
                            {
                                inQuote = false;
                            }

                            if (hasMetQualifier == false)
                            {
                                fieldBuffer.Append(CurrentChar);
                            }
                            else
                            {
                                if (nextFieldIndex == 0)
                                {
                                    fieldsArray.Add(null);
                                }
                                else
                                {
                                    fieldsArray.Add(fieldBuffer.ToString());
                                }
                                fieldBuffer.Length = 0;
                                nextFieldIndex = -1;
                                inQuote = false;
                                hasMetQualifier = false;
                            }
                        }
                        else // not in quote, split field
                        {
                            // An empty unquoted field is stored as null, not as an empty string,
                            // so a;;b gives a, null, b. A quoted empty field gives an empty string
                            // instead.
                            if (nextFieldIndex == 0)
                            {
                                fieldsArray.Add(null);
                            }
                            else
                            {
                                fieldsArray.Add(fieldBuffer.ToString());
                            }
                            fieldBuffer.Length = 0;
                            nextFieldIndex = -1;
                            inQuote = false;
                            hasMetQualifier = false;
                        }
                    }
                    else if (CurrentChar == '\r')
                    {
                        // Only a carriage return ends a record, and it swallows a following line
                        // feed. A lone line feed is copied into the field like any other
                        // character. Inside an open quote, CR or CRLF is kept in the field, so one
                        // record can span several lines.
                        if (inQuote && !hasMetQualifier)
                        {
                            fieldBuffer.Append(CurrentChar);
                            if (_streamReader.Peek() == '\n')
                            {
                                _streamReader.Read();
                                fieldBuffer.Append('\n');
                            }
                        }
                        else
                        {
                            if (_streamReader.Peek() == '\n')
                            {
                                _streamReader.Read();
                            }
                            break;
                        }
                    }
                    else
                    {
                        fieldBuffer.Append(CurrentChar);
                    }
                    nextFieldIndex++;
                }
                // The last field is stored the same way after the loop, so a trailing separator
                // adds a null and a blank line gives a single null field.
                if(nextFieldIndex == 0)
                {
                    fieldsArray.Add(null);
                }
                else
                {
                    fieldsArray.Add(fieldBuffer.ToString());
                }
                fieldBuffer = null;
                // A record whose field count differs from the header's is rejected with a message
                // naming both counts and lineNumber. The caller gets null, just as at end of data.
                if (fieldsArray.Count != _HeaderFields.Count)
                {
                    _lastError = CResources._InvalidDelimiter + fieldsArray.Count + CResources._EqualFields + _HeaderFields.Count + CResources._OnLine + lineNumber + CResources._DOT; ;
                    return null;
                }
            }
            catch(Exception)
            {
                // Read failures report only the line number.
                _lastError = CResources._InvalidDelimiter + lineNumber + CResources._DOT;;
                return null;
            }
            return fieldsArray;
        }
        #endregion

    }
}
