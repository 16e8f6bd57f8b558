/*
 * Repository for user list rows that matches a Guid against the SyncId column.
 */
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using System;
using System.Data;
using System.Linq;
using SELRERA.DB.Utilities;

namespace SELRERA.BLL.Repositories
{
    public class UserListRepo : Repository<UserListDbModel>
    {
        public UserListRepo(IDbConnection connection) : base(connection)
        {
        }

        public override UserListDbModel GetById(Guid id)
        {
            // Returns at most one row, or default when no SyncId matches.
            return DbCommands.Select<UserListDbModel>(_conn, t => t.SyncId == id, limit: 1).FirstOrDefault();
        }
    }
}
