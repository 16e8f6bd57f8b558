/*
 * Ties a contact to a row identified by manaproc_id. All three Guids are virtual and non-nullable,
 * and they default to Guid.Empty.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("ControlPerson")]
    public class ControlPersonDbModel
    {
        [MapToField("control_person_id")]
        public virtual Guid ControlPersonId { get; set; }

        [MapToField("contact_id")]
        public virtual Guid ContactId { get; set; }

        [MapToField("manaproc_id")]
        public virtual Guid ManProcId { get; set; }
    }
}
