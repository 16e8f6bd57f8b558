/*
 * Extends ManagerProcedureInfo with internal fields read from a ManagerProcedure row: the debtor,
 * manager and procedure ids, court names, the procedure type and the manager title.
 */
using System;
using OBVEVO.Domain.PacketRequest;

namespace GARTARO.PacketRequest.Data.DBModel
{
    internal class ManagerProcedureDBModel: ManagerProcedureInfo
    {
        internal Guid DebtorId { get; set; }
        
        internal Guid ManagerId { get; set; }
        
        internal Guid ProcedureId { get; set; }
        
        /// <summary>
        /// Each of the three ...Foundation short values sits beside a matching ...CourtName string.
        /// </summary>
        internal short BeginFoundation { get; set; }

        internal string BeginFoundationCourtName { get; set; }
        
        internal short AppointFoundation { get; set; }

        internal string AppointFoundationCourtName { get; set; }

        internal short DeceasedFoundation { get; set; }

        internal string DeceasedFoundationCourtName { get; set; }

        internal string CourtName { get; set; }

        internal string ProcedureType { get; set; }

        internal string ManagerTitle { get; set; }
        internal bool IsIOManager { get; set; }
    }
}
