using System;

namespace GARTARO.Data.CS.ProcedureRegister.Model
{
    /// <summary>
    /// The draft procedure row that RegisterTempDAO.InsertManagerProcedure writes for a debtor and
    /// manager; the registration fills in the rest later. Dates start at today, the rest at zero.
    /// </summary>
    public sealed class TempManagerProcedure
    {
        public TempManagerProcedure(Guid debtorId, Guid managerId)
        {
            DebtorId = debtorId;
            ManagerId = managerId;
            ProcedureStart = DateTime.Today;
            ProcedureFinish = DateTime.Today;
            AssignedManagerDate = DateTime.Today;
        }

        public Guid Id { get; set; }

        public Guid DebtorId { get; set; }

        public Guid ManagerId { get; set; }

        public Guid ProcedureId { get; set; }

        public Guid ContactId { get; set; }

        public DateTime ProcedureStart { get; set; }

        public DateTime ProcedureFinish { get; set; }

        public DateTime AssignedManagerDate { get; set; }

        public bool Closed { get; set; }

        public short BeginFoundation { get; set; }

        public short AppointFoundation { get; set; }

        public int ProjectGroupId { get; set; }
    }
}
