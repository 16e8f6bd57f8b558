/*
 * Contract for an upgrade step run on one database connection.
 */
using System.Data;

namespace OBVEVO.DBUpdate
{
    internal interface IDBUpgrade
    {
        void Update(IDbConnection connection);
    }
}
