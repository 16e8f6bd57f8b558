using System;
using System.Data;

namespace OBVEVO.DBUpdate.ManagerProcedureUpdate
{
    /// <summary>
    /// Update step to 4.300 of the procedures; a database still below 4.300 is refused here
    /// (README).
    /// </summary>
    public static class ManagerProcedureTo43000
    {
        public static void UpdateManagerProcedureTo43000(Version version, IDbConnection connection, IDbTransaction transaction)
        {
            if (!(version.Major == 4 && version.Minor == 300 && version.Build < 0))
                return;
            throw new DBUpdateException("Обновление базы данных до версии 4.300 в этой сборке недоступно", null);
        }
    }
}
