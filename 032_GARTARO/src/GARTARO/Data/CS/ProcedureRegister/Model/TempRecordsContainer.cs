using System;

namespace GARTARO.Data.CS.ProcedureRegister.Model
{
    /// <summary>
    /// The ids of the draft records made when a procedure registration starts (manager, debtor,
    /// procedure), and how the registration went; the register BOs and the VB registration window
    /// pass it along.
    /// </summary>
    public sealed class TempRecordsContainer
    {
        public Guid ManagerId { get; set; }

        public Guid DebtorId { get; set; }

        public Guid ManProcId { get; set; }

        /// <summary>The debtor was found in the database, so deleting the drafts keeps it.</summary>
        public bool IsDebtorAlreadyExist { get; set; }

        public bool IsRegisterFinished { get; set; }

        public bool IsUseOldForm { get; set; }
    }
}
