/*
 * Plain data holder for one appointment, as filled by the action-based creator. Each property
 * reads and writes its own private field with no checks, so until set the values are Guid.Empty,
 * DateTime.MinValue, null strings, false and zero. The only derived value is the end date, which
 * falls back to one hour after the start when none was assigned.
 */
using System;
using System.Diagnostics;
using GARTARO.Domain;

namespace OBVEVO.DBUpdate.AppointmentUpdate
{
    internal class AppointmentItem
    {
        /// <summary>
        /// Backing fields are hidden from the debugger, so only the properties show when inspecting
        /// an instance.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid m_id;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid m_authorID;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid m_deptorID;

        /// <summary>
        /// Nullable, unlike the author and debtor identifiers, so an item can exist with no manager
        /// procedure.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid? m_manProcID;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime m_appointmentDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_shortDescription;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_Description;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_lawText;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_Notes;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_Done;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int m_type;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Guid m_refID;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_debtor;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int m_priority;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int m_tag;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_googleEvent;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_isUnread;

        /// <summary>
        /// Null means no end date was assigned; AppointmentEndDate then computes one from the
        /// start.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? m_appointmentEndDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_casenumber;

        public Guid ID
        {
            get { return m_id; }
            set { m_id = value; }
        }
        public Guid AuthorID
        {
            get { return m_authorID; }
            set { m_authorID = value; }
        }

        public Guid DebtorID
        {
            get { return m_deptorID; }
            set { m_deptorID = value; }
        }

        public Guid? ManProcID
        {
            get { return m_manProcID; }
            set { m_manProcID = value; }
        }

        public DateTime AppointmentDate
        {
            get { return m_appointmentDate; }
            set { m_appointmentDate = value; }
        }

        public string ShortDescription
        {
            get { return m_shortDescription; }
            set { m_shortDescription = value; }
        }

        public string Description
        {
            get { return m_Description; }
            set { m_Description = value; }
        }
        public string LawText
        {
            get { return m_lawText; }
            set { m_lawText = value; }
        }
        public string Notes
        {
            get { return m_Notes; }
            set { m_Notes = value; }
        }

        public bool Done
        {
            get { return m_Done; }
            set { m_Done = value; }
        }
        public int Type
        {
            get { return m_type; }
            set { m_type = value; }
        }

        public Guid RefID
        {
            get { return m_refID; }
            set { m_refID = value; }
        }

        public string Debtor
        {
            get { return m_debtor; }
            set { m_debtor = value; }
        }

        public int Priority
        {
            get { return m_priority; }
            set { m_priority = value; }
        }
        /// <summary>
        /// For action-based items this holds the source action's priority, while Priority itself is
        /// set to 0.
        /// </summary>
        public int Tag
        {
            get { return m_tag; }
            set { m_tag = value; }
        }
        public string GoogleEventId
        {
            get { return m_googleEvent; }
            set { m_googleEvent = value; }
        }

        public bool IsUnread
        {
            get { return m_isUnread; }
            set { m_isUnread = value; }
        }

        /// <summary>
        /// Private wrapper that keeps the nullable state out of the public API; only
        /// AppointmentEndDate uses it.
        /// </summary>
        private Nullable<DateTime> _appointmentEndDate
        {
            get { return m_appointmentEndDate; }
            set { m_appointmentEndDate = value;}
        }

        /// <summary>
        /// Returns the stored end if one was set, otherwise AppointmentDate plus one hour; for
        /// example, a start of 10:00 with no end gives 11:00. The fallback is recomputed on each
        /// read, so a later change to AppointmentDate moves it. Once a value is set, the
        /// non-nullable setter offers no way back to the fallback.
        /// </summary>
        public DateTime AppointmentEndDate
        {
            get 
            { 
                return _appointmentEndDate.HasValue ? _appointmentEndDate.Value : AppointmentDate.AddHours(1); 
            }
            set
            {
                _appointmentEndDate = value;
            }
        }

        /// <summary>
        /// Filled from the procedure's verdict_id by the action-based creator.
        /// </summary>
        public string Casenumber
        {
            get { return m_casenumber; }
            set { m_casenumber = value; }
        }
    }
}
