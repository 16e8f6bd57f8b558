/*
 * Numbering settings: the stored last-number counters plus a template string.
 */
namespace GALRIRIX.Economic.Subjects
{
    public interface INumberingSettings : NumberingProcessor.INumbers
    {
        string Template { get; set; }
    }
}
