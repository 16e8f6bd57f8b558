/*
 * Text-file CSV profile that returns no reader; when writing, it fills unset CSV settings with
 * defaults before building the CsvWriter.
 */
using System;
using Formats;

namespace Profiles
{
    public class CsvProfile : FormatProfile
    {
        //-----------------------
        // tors
        //-----------------------
        public CsvProfile() : base(FormatKind.Csv, ProfileStrings.CsvTitle(), ProfileStrings.TextExtension(), ProfileStrings.TextFilter()) { }
        //-----------------------
        // profile
        //-----------------------
        public override RecordReader ReadRecord(FormatOptions options, FormatSource source) { return null; }
        public override RecordWriter WriteRecord(FormatOptions options)
        {
            // Direct cast, so options of any other type throw InvalidCastException.
            CsvFormatOptions csvOptions = (CsvFormatOptions)options;
            // The defaults are applied only when the settings equal default(CsvSettings): header
            // on, double-quote quoting, comma delimiter, no trimming, and the line ending from
            // ProfileStrings; partly set settings are used as they are.
            if (csvOptions.Csv.Equals(default(CsvSettings))) { csvOptions.Csv.WriteHeader = true; csvOptions.Csv.LineEnding = ProfileStrings.LineEnding(); csvOptions.Csv.QuoteChar = '"'; csvOptions.Csv.Delimiter = ','; csvOptions.Csv.TrimFields = false; }
            return new CsvWriter(options.Target, csvOptions.Csv);
        }
        //-----------------------
    }
}
