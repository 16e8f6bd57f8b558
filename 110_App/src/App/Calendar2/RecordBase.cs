/*
 * Declares a three-level chain across namespaces: RecordBase holds a number and label,
 * DetailedRecord adds a title, and NoticeDetails adds heading, subject and reference texts plus a
 * footer.
 */
namespace App.Calendar2
{
    public class RecordBase
    {
        public RecordBase()
        {
        }

        public int Number;

        public string Label;
    }
}


namespace App.Clients
{
    /// <summary>
    /// Inherits Number and Label from RecordBase; no logic.
    /// </summary>
    public class DetailedRecord : App.Calendar2.RecordBase
    {
        public DetailedRecord()
        {
        }

        public string Title;
    }
}

namespace App.Calendar.Services
{
    public class NoticeDetails : App.Clients.DetailedRecord
    {
        public NoticeDetails()
        {
        }

        public string Heading;

        public string HeadingText;

        public string Subject;

        public string SubjectText;

        public string Reference;

        public string ReferenceText;

        public string Footer;
    }
}
