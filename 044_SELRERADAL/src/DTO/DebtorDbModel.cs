/*
 * Holds one Deptor row keyed by deptor_id, with a name plus ifns_id and account_contact_id links.
 * Both links are non-nullable Guids.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("Deptor")]
    public class DebtorDbModel
    {
        [TableKey]
        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("name")]
        public string Name { get; set; }

        [MapToField("ifns_id")]
        public Guid IfnsId { get; set; }

        [MapToField("account_contact_id")]
        public Guid AccountContactId { get; set; }
    }
}
