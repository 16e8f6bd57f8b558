/*
 * Links a contact and a manproc_id. Its id maps to the column ID, and ContactId maps to
 * debitor_contact_id.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("DeptorsDebt")]
    public class DebtorsDebtDbModel
    {
        [MapToField("ID")]
        public Guid DebtorDebtId { get; set; }

        [MapToField("debitor_contact_id")]
        public Guid ContactId { get; set; }

        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }
    }
}
