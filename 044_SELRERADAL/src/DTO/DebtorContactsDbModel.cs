/*
 * Link row between deptor_id and contact_id, with no property marked as the table key.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("DeptorContacts")]
    public class DebtorContactsDbModel
    {
        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }
    }
}
