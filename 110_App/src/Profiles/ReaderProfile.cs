/*
 * Reads a RecordTable source into options.Target through a SpreadsheetReader, and treats the first
 * row as a header whenever options.Settings.Header is not empty; no writer is offered.
 */
using Formats;

namespace Profiles
{
    public class ReaderProfile : FormatProfile
    {
        //-----------------------
        // tors
        //-----------------------
        public ReaderProfile() : base(FormatKind.Reader, ProfileStrings.ReaderTitle(), ProfileStrings.ReaderExtension(), ProfileStrings.ReaderFilter()) { }
        //-----------------------
        // profile
        //-----------------------
        public override RecordReader ReadRecord(FormatOptions options, FormatSource source) { return new SpreadsheetReader((RecordTable)source, options.Target, false) { HasHeader = !options.Settings.Header.IsEmpty() }; }
        /// <summary>
        /// Returning null marks this kind as read-only for callers.
        /// </summary>
        public override RecordWriter WriteRecord(FormatOptions options) { return null; }
        //-----------------------
    }
}
