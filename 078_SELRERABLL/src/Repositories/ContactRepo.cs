/*
 * Looks up one contact record by its ContactId through the connection held by the repository base,
 * requesting at most one row and returning null when nothing matches.
 */
using SELRERA.BLL.Utilities;
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;
using System;
using System.Data;
using System.Linq;
using System.Linq.Expressions;


namespace SELRERA.BLL.Repositories
{
    public class ContactRepo : Repository<ContactDbModel>
    {
        public ContactRepo(IDbConnection connection) : base(connection)
        {
        }

        public override ContactDbModel GetById(Guid id)
        {
            return _conn.Select<ContactDbModel>(t => t.ContactId == id, 1).FirstOrDefault();
        }
    }
}
