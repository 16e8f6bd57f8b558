/*
 * Base for the database services below: it keeps the connection passed in as dbConnection for
 * subclasses.
 */
using System.Data;

namespace App.Dialogs2
{
    public abstract class DbServiceBase
    {
        protected IDbConnection dbConnection;

        public DbServiceBase(IDbConnection connection)
        {
            dbConnection = connection;
        }
    }
}
