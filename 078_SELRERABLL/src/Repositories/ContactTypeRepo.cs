/*
 * Looks up one contact type by its TypeId through the connection held by the repository base,
 * limited to one row, and returns null when no row matches.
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
    public class ContactTypeRepo : Repository<ContactTypeDbModel>
    {
        public ContactTypeRepo(IDbConnection connection) : base(connection)
        {
        }
        public override ContactTypeDbModel GetById(Guid id)
        {
            return _conn.Select<ContactTypeDbModel>(t => t.TypeId == id, 1).FirstOrDefault();
        }
    }
}
