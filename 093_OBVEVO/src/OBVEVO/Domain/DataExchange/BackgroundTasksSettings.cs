/*
 * Holds two on/off switches, each with an optional day count, as independent values. Setting a
 * count does not turn its switch on, and a null count means no value was given.
 */
namespace OBVEVO.Domain.DataExchange
{
    public class BackgroundTasksSettings
    {
        private bool SaveReportInWord;
        /// <summary>
        /// short? accepts -32768 to 32767 with no range check, so zero or negative counts are
        /// stored as given.
        /// </summary>
        private short? saveReportInWordForDaysBefore;
        private bool AutomaticSendingReportsToCreditorsByEmail;
        private short? automaticSendingReportsToCreditorsByEmailForDaysBefore;

        public bool IsSaveReportInWord
        {
            get { return this.SaveReportInWord; }
            set { this.SaveReportInWord = value; }
        }

        public short? SaveReportInWordForDaysBefore
        {
            get { return this.saveReportInWordForDaysBefore; }
            set { this.saveReportInWordForDaysBefore = value; }
        }

        public bool IsAutomaticSendingReportsToCreditorsByEmail
        {
            get { return this.AutomaticSendingReportsToCreditorsByEmail; }
            set { this.AutomaticSendingReportsToCreditorsByEmail = value; }
        }

        public short? AutomaticSendingReportsToCreditorsByEmailForDaysBefore
        {
            get { return this.automaticSendingReportsToCreditorsByEmailForDaysBefore; }
            set { this.automaticSendingReportsToCreditorsByEmailForDaysBefore = value; }
        }
    }
}
