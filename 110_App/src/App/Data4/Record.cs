/*
 * Holds six descriptive values for one item, each private field read and written through its own
 * Get/Set method pair, with no checks or side effects between them.
 */
namespace App.Data4
{
    /// <summary>
    /// Marked ComVisible so COM clients can reach the public class and its Get/Set methods.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class Record
    {
        private string title;

        private string subtitle;

        /// <summary>
        /// Starts as Slot01, the enum's zero value, until SetCategory is called.
        /// </summary>
        private Record.CategoryKind category;

        private string author;

        private string summary;

        private string notes;

        /// <summary>
        /// Leaves every string field null, so Get methods return null until the matching Set runs.
        /// </summary>
        public Record()
        {
        }

        public string GetTitle()
        {
            return title;
        }

        /// <summary>
        /// Stores the value as given, null or empty included, with no trimming or validation.
        /// </summary>
        public void SetTitle(string value)
        {
            title = value;
        }

        public string GetSubtitle()
        {
            return subtitle;
        }

        public void SetSubtitle(string value)
        {
            subtitle = value;
        }

        public Record.CategoryKind GetCategory()
        {
            return category;
        }

        public void SetCategory(Record.CategoryKind value)
        {
            category = value;
        }

        public string GetAuthor()
        {
            return author;
        }

        public void SetAuthor(string value)
        {
            author = value;
        }

        public string GetSummary()
        {
            return summary;
        }

        public void SetSummary(string value)
        {
            summary = value;
        }

        public string GetNotes()
        {
            return notes;
        }

        public void SetNotes(string value)
        {
            notes = value;
        }

        /// <summary>
        /// Uses default numbering, so Slot01 is 0 and Slot12 is 11.
        /// </summary>
        public enum CategoryKind
        {
            Slot01,
            Slot02,
            Slot03,
            Slot04,
            Slot05,
            Slot06,
            Slot07,
            Slot08,
            Slot09,
            Slot10,
            Slot11,
            Slot12
        }
    }
}
