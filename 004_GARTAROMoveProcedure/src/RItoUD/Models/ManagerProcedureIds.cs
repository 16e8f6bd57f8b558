/*
 * Debtor, manager, procedure and manproc ids plus a closed flag, each mapped by MapToField.
 * DebtorId is tagged with the column name deptor_id, spelled as given.
 */
using GARTARO.DBHelpers;
using System;

namespace GARTARO.MoveProcedure.RItoUD.Models
{
    class ManagerProcedureIds
    {
        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("manager_id")]
        public Guid ManagerId { get; set; }

        [MapToField("procedure_id")]
        public Guid ProcedureId { get; set; }

        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }

        [MapToField("closed")]
        public bool IsClosed { get; set; }
    }
}
