/*
 * Registers the Record kind with its title, extension and filter from ProfileStrings; ReadRecord
 * returns null, so this profile only produces writers.
 */
namespace Formats
{
    public class RecordFormat : FormatProfile
    {
        //-----------------------
        // tors
        //-----------------------
        public RecordFormat() : base(FormatKind.Record, ProfileStrings.RecordTitle(), ProfileStrings.RecordExtension(), ProfileStrings.RecordFilter()) { }
        //-----------------------
        // profile
        //-----------------------
        public override RecordReader ReadRecord(FormatOptions options, FormatSource source) { return null; }
        /// <summary>
        /// The writer is built on options.Target alone; no other option is read.
        /// </summary>
        public override RecordWriter WriteRecord(FormatOptions options) { return new RecordStreamWriter(options.Target); }
        //-----------------------
    }
}
