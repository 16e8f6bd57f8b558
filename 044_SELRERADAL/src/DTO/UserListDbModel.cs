/*
 * Pairs a sync_id with a user_id. ContactDbModel has a nullable sync_id column as well.
 */
using System;
using SELRERA.DB.Attributes;

namespace SELRERA.DAL.DTO
{
    [MapToTable("UserList")]
    public class UserListDbModel
    {
        [MapToField("sync_id")]
        public Guid SyncId { get; set; }

        [MapToField("user_id")]
        public Guid UserId { get; set; }
    }
}
