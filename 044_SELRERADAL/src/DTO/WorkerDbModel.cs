/*
 * Links a contact to a deptor_id under its own worker_id. All three Guids are non-nullable.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("Worker")]
    public class WorkerDbModel
    {
        [MapToField("worker_id")]
        public Guid WorkerId { get; set; }

        [MapToField("deptor_id")]
        public Guid DebtorId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }
    }
}
