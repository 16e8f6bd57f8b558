/*
 * Export-side CSV profile that uses the text extension and filter, returns no reader, and passes
 * the caller's CSV settings unchanged to a CsvWriter.
 */
using Formats;

namespace Profiles
{
    public class CsvExportProfile : FormatProfile
    {
        //-----------------------
        // tors
        //-----------------------
        public CsvExportProfile() : base(FormatKind.CsvExport, ProfileStrings.CsvExportTitle(), ProfileStrings.TextExtension(), ProfileStrings.TextFilter()) { }
        //-----------------------
        // profile
        //-----------------------
        public override RecordReader ReadRecord(FormatOptions options, FormatSource source) { return null; }
        /// <summary>
        /// options must be a CsvFormatOptions; otherwise the as-cast yields null and reading .Csv
        /// throws NullReferenceException.
        /// </summary>
        public override RecordWriter WriteRecord(FormatOptions options) { return new CsvWriter(options.Target, (options as CsvFormatOptions).Csv); }
        //-----------------------
    }
}
