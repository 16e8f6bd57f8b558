/*
 * Models a calendar entry tied to a debtor and optionally a ManProcID, with descriptive texts,
 * task status, assignee and Google Calendar sync fields. Its end time falls back to one hour after
 * the start when none has been set.
 */
using System;

namespace GARTARO.Domain
{
    using Newtonsoft.Json;
	
    public class Appointment
    {
        public Guid ID { get; set; }

        public Guid AuthorID { get; set; }

        public Guid DebtorID { get; set; }

        public Guid? ManProcID { get; set; }

        public DateTime AppointmentDate { get; set; }

        public string ShortDescription { get; set; }

        public string Description { get; set; }

        public string LawText { get; set; }

        public string Notes { get; set; }

        public bool Done { get; set; }

        public int Type { get; set; }

        public Guid RefID { get; set; }

        public string Debtor { get; set; }

        public string ProcedureType { get; set; }

        public int Priority { get; set; }

        public int Tag { get; set; }

        public string GoogleEventId { get; set; }

        public bool SendToGoogleCalendar { get; set; }

        /// <summary>
        /// Backing store for AppointmentEndDate; null means no explicit end has been set.
        /// </summary>
        private DateTime? _appointmentEndDate { get; set; }
        public DateTime AppointmentEndDate
        {
            get
            {
                // Computed on every read, so a later change to AppointmentDate moves the default
                // end too; a start of 10:00 with no stored end gives 11:00.
                if (!this._appointmentEndDate.HasValue)
                {
                    return this.AppointmentDate.AddHours(1);
                }

                return this._appointmentEndDate.Value;
            }
            set
            {
                // Once set, the stored value wins even if it is earlier than AppointmentDate.
                this._appointmentEndDate = value;
            }
        }

        public DateTime UpdatedDate { get; set; }

        public bool IsUnread { get; set; }

        public string Url { get; set; }

        public string Address { get; set; }

        public string Casenumber { get; set; }

        public string HearingPlace { get; set; }

        public int TaskStatus { get; set; }

        public Guid AssigneeId { get; set; }

        public string Histories { get; set; }

        public Appointment()
        {
            // String fields start empty rather than null; ProcedureType, Url, Address, Casenumber
            // and HearingPlace are not set here and stay null.
            this.ID = Guid.Empty;
            this.AuthorID = Guid.Empty;
            this.DebtorID = Guid.Empty;
            this.ManProcID = null;
            // Both timestamps take the local time at construction.
            this.AppointmentDate = DateTime.Now;
            this.ShortDescription = string.Empty;
            this.Description = string.Empty;
            this.LawText = string.Empty;
            this.Notes = string.Empty;
            this.Done = false;
            this.Type = 0;
            this.RefID = Guid.Empty;
            this.Debtor = string.Empty;
            this.GoogleEventId = string.Empty;
            this.SendToGoogleCalendar = false;
            this._appointmentEndDate = null;
            this.UpdatedDate = DateTime.Now;
            this.IsUnread = false;
            this.TaskStatus = 0;
            this.AssigneeId = Guid.Empty;
            this.Histories = string.Empty;
        }
    }
}
