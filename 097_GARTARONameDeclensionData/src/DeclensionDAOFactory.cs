/*
 * Builds the person-name declension DAO over the given connection, returning null rather than
 * throwing when no connection is supplied.
 */
using System.Data;
using GARTARO.NameDeclension.Data.Interfaces;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Data {
    public static class DeclensionDAOFactory
    {
        public static INameDeclensionDAO<DeclensionFIOInfo> CreateForPerson(IDbConnection connection)
        {
            if (connection == null) return null;
            return new FIODeclensionDAO(connection);
        }

    }
}
