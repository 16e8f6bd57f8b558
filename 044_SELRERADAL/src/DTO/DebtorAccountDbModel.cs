/*
 * Links a deptor_id to a contact. The ContactId property maps to account_contact_id, not
 * contact_id, so the property and column names differ.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("DeptorAccount")]
    public class DebtorAccountDbModel
    {
        [MapToField("deptor_account_id")]
        public Guid DebtorAccountId { get; set; }

        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("account_contact_id")]
        public Guid ContactId { get; set; }
    }
}
