/*
 * Carries the details of a creditors' meeting message: time and place of the meeting, registration
 * and examination, the meeting form, region time zone and agenda.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage
{
    using System;

    public class MeetingCreditorMessageModel
    {
        public DateTime? MeetingDateTime { get; set; }

        public string MeetingPlace { get; set; }

        /// <summary>
        /// Not nullable, unlike the other dates, so unset registration bounds hold
        /// DateTime.MinValue.
        /// </summary>
        public DateTime RegistrationBegin { get; set; }

        public DateTime RegistrationEnd { get; set; }

        public string RegistrationPlace { get; set; }

        public DateTime? ExaminationDate { get; set; }

        public string ExaminationPlace { get; set; }

        public MeetingFormKind KindAssembly { get; set; }

        public string RegionTimeZone { get; set; }

        public string MeetingAgenda { get; set; }
    }
}
