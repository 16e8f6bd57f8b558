/*
 * Looks up procedure-list rows by ProcedureTypeId. It implements no IContactLink, so it has
 * neither a linked-record scan nor relinking.
 */
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;
using System;
using System.Data;
using System.Linq;

namespace SELRERA.BLL.Repositories
{
    /// <inheritdoc />
    public class ProcedureListRepo : Repository<ProcedureListDbModel>
    {
        /// <inheritdoc />
        public ProcedureListRepo(IDbConnection connection) : base(connection)
        {
        }

        /// <inheritdoc />
        public override ProcedureListDbModel GetById(Guid id)
        {
            return _conn.Select<ProcedureListDbModel>(t => t.ProcedureTypeId == id, 1) .FirstOrDefault();
        }
    }
}
