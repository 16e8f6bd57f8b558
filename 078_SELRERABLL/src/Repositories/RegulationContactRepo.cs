/*
 * Repository for regulation contact rows that finds one record by its RegulationContactId, using
 * the connection handed to the base repository.
 */
using System;
using System.Data;
using System.Linq;
using SELRERA.DAL.DTO;
using SELRERA.DAL.Interfaces;
using SELRERA.DB.Utilities;

namespace SELRERA.BLL.Repositories
{
    public class RegulationContactRepo : Repository<RegulationContactDbModel>
    {
        public RegulationContactRepo(IDbConnection connection) : base(connection)
        {
        }

        public override RegulationContactDbModel GetById(Guid id)
        {
            // The query is limited to one row, and default is returned when nothing matches.
            return DbCommands.Select<RegulationContactDbModel>(_conn, t => t.RegulationContactId == id, limit: 1).FirstOrDefault();
        }
    }
}
