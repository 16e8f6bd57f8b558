/*
 * Looks up one category record by its CategoryId through the connection held by the repository
 * base, asking Select for at most one row and returning null when none matches.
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
    public class CategoryRepo : Repository<CategoryDbModel>
    {
        public CategoryRepo(IDbConnection connection) : base(connection)
        {
        }
        public override CategoryDbModel GetById(Guid id)
        {
            return _conn.Select<CategoryDbModel>(t => t.CategoryId == id, 1).FirstOrDefault();
        }
    }
}
