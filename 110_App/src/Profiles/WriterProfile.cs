/*
 * Reads a RecordTable source into options.Target with a PlainReader, and sets HasHeader when
 * options.Settings.Header is not empty; WriteRecord returns null, so no writer is produced.
 */
using Formats;

namespace Profiles
{
    /// <summary>
    /// Shares the text extension and filter from ProfileStrings with the CSV profiles.
    /// </summary>
    public class WriterProfile : FormatProfile
    {
        //-----------------------
        // tors
        //-----------------------
        public WriterProfile() : base(FormatKind.Writer, ProfileStrings.WriterTitle(), ProfileStrings.TextExtension(), ProfileStrings.TextFilter()) { }
        //-----------------------
        // profile
        //-----------------------
        public override RecordReader ReadRecord(FormatOptions options, FormatSource source) { return new PlainReader((RecordTable)source, options.Target) { HasHeader = !options.Settings.Header.IsEmpty() }; }
        public override RecordWriter WriteRecord(FormatOptions options) { return null; }
        //-----------------------
    }
}
