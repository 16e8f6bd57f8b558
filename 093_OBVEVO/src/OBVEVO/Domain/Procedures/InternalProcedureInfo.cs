/*
 * Describes one procedure as held inside the program, with its identifiers, case number, dates and
 * session time split into integer hours and minutes. It also carries selected and closed flags and
 * a display title.
 */
using System;

namespace OBVEVO.Domain.Procedures
{
    public class InternalProcedureInfo : IEquatable<InternalProcedureInfo>
    {
        public Guid ManProcID { get; set; }

        public string Debtor { get; set; }

        public Guid ManagerID { get; set; }

        public string OrderNumber { get; set; }

        public string OrderDate { get; set; }

        public DateTime NextSessionDate { get; set; }

        public int NextSessionTimeHours { get; set; }

        public int NextSessionTimeMinutes { get; set; }

        public DateTime FinishDate { get; set; }

        public Guid ProcedureType { get; set; }

        public string ProcedureTpl { get; set; }

        public DateTime ResolutionDate { get; set; }

        public DateTime ResolutioManagerAssignDatenDate { get; set; }

        public bool IsSelected { get; set; }

        public bool IsClosed { get; set; }

        /// <summary>
        /// Rebuilt on every read, so Debtor "A" and ProcedureTpl "B" give "A, B". A null part
        /// becomes empty text, leaving for example ", B".
        /// </summary>
        public string Title { get { return (this.Debtor + ", " + this.ProcedureTpl); } }

        public bool Equals(InternalProcedureInfo other)
        {
            return false;
        }
    }
}
