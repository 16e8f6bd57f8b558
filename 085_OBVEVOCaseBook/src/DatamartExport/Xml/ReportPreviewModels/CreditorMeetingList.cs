/*
 * Holds four arrays of meetings, all typed as CreditorMeeting and grouped by the body that meets,
 * plus the procedure data for a report preview.
 */
namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels
{
    public class CreditorMeetingList
    {
        public CreditorMeeting[] CreditorMeetings { get; set; }
        public CreditorMeeting[] WorkerMeetings { get; set; }
        public CreditorMeeting[] CommiteeMeetings { get; set; }
        public CreditorMeeting[] DeveloperMeetings { get; set; }

        public ProcedureData ProcedureData { get; set; }
    }
}
