/*
 * Repository for system table rows, which are looked up by a string key instead of a Guid.
 */
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using System;
using System.Data;
using System.Linq;

namespace SELRERA.BLL.Repositories
{
    public class SystemTableRepo : Repository<SystemTableDbModel>
    {
        public SystemTableRepo(IDbConnection connection) : base(connection)
        {
        }

        public override SystemTableDbModel GetById(Guid id)
        {
            // Lookup by id always throws, so callers must use GetByKey.
            throw new NotSupportedException();
        }

        public SystemTableDbModel GetByKey(string key)
        {
            // Returns the first row with that key, or default when the key is absent.
            return base.GetByParams(t => t.Key == key, limit: 1).FirstOrDefault();
        }
    }
}
