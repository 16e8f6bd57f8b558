/*
 * Holds a single Text value for the efrsb namespace.
 */
namespace Interop.Mimelio.efrsb
{
    public class Other
    {
        public string Text { get; set; }
    }
}
