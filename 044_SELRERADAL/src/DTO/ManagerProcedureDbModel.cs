/*
 * Holds one ManagerProcedure row, whose manproc_id is the value other DTOs carry as ManProcId. It
 * links a deptor_id, a procedure_id (the key of ProcedureListDbModel), contact_id, declarant_id,
 * rosreestr_id, newspaper_contact_id and owner_contact_id. None of these Guids is nullable.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("ManagerProcedure")]
    public class ManagerProcedureDbModel
    {
        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }

        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("procedure_id")]
        public Guid ProcedureTypeId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }

        [MapToField("declarant_id")]
        public Guid DeclarantId { get; set; }

        [MapToField("rosreestr_id")]
        public Guid RosreestrId { get; set; }

        [MapToField("newspaper_contact_id")]
        public Guid NewspaperContactId { get; set; }

        [MapToField("owner_contact_id")]
        public Guid OwnerContactId { get; set; }
    }
}
