/*
 * Carries the same three Guid columns as MailInDbModel, declared in a different order and mapped
 * to the MailOut table.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("MailOut")]
    public class MailOutDbModel
    {
        [MapToField("mail_id")]
        public Guid MailId { get; set; }

        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }
    }
}
