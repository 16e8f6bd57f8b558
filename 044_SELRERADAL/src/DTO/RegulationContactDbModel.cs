/*
 * Maps a regulation_contact_id to a contact_id, and neither property is marked as the table key.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("RegulationContact")]
    public class RegulationContactDbModel
    {
        [MapToField("regulation_contact_id")]
        public Guid RegulationContactId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }
    }
}
