using System;

namespace OBVEVO.CaseBook.CourtMessages
{
    /// <summary>
    /// Аргументы события сохранения заседания: мероприятие и сведения о дате и месте заседания
    /// </summary>
    public class CaseHearingSavingEventArgs : System.EventArgs
    {
        /// <summary>
        /// Both values are stored as given, with no null check.
        /// </summary>
        public CaseHearingSavingEventArgs(global::GARTARO.Domain.Appointment appointment, CourtMessageInfo courtInfo)
        {
            CaseHearingData = appointment;
            CaseHearingDatePlaceInfo = courtInfo;
        }
        /// <summary>
        /// The appointment being saved.
        /// </summary>
        public global::GARTARO.Domain.Appointment CaseHearingData { get; set; }
        /// <summary>
        /// The court hearing record the appointment was built from.
        /// </summary>
        public CourtMessageInfo CaseHearingDatePlaceInfo { get; set; }
    }
}
