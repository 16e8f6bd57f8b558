/*
 * Creates a declension record store over a database connection, or returns null when no connection
 * is given.
 */
using System.Data;
using OBVEVO.Domain.Declension;

namespace PersonalPropertyReports
{
    public static class RepositoryFactory
    {
        public static IEntityStore<DeclensionFIOInfo> CreateRepository(IDbConnection connection)
        {
            if (connection == null)
            {
                return null;
            }

            return new NameDeclensionDao(connection);
        }
    }
}
