/*
 * Records a contact's place for one manproc_id, with registry_id marked as the key. Queue is a
 * plain int that defaults to 0 when unset.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("CreditorRegistry")]
    public class CreditorRegistryDbModel
    {
        [TableKey]
        [MapToField("registry_id")]
        public Guid CreditorRegistryId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }

        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }

        [MapToField("queue")]
        public int Queue { get; set; }
    }
}
