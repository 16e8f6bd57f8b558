/*
 * Ties a mail_id to a contact and a manproc_id, with no property marked as the table key.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("MailIn")]
    public class MailInDbModel
    {
        [MapToField("mail_id")]
        public Guid MailId { get; set; }

        [MapToField("contact_id")]
        public Guid ContactId { get; set; }

        [MapToField("manproc_id")]
        public Guid ManProcId { get; set; }
    }
}
