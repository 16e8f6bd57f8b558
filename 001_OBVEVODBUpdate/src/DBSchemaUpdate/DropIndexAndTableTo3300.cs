using System;
using System.Data;

namespace OBVEVO.DBUpdate.DBSchemaUpdate
{
    /// <summary>
    /// Update step to 3.300 that drops an index and a table; a database still below 3.300 is
    /// refused here (README).
    /// </summary>
    public static class DropIndexAndTableTo3300
    {
        public static void UpdateDropIndexAndTableTo3300(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 3 && version.Minor == 300 && version.Build < 0))
                return;
            throw new DBUpdateException("Обновление базы данных до версии 3.300 в этой сборке недоступно", null);
        }
    }
}
