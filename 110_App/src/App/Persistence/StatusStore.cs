/*
 * Checks and changes records tied to a Guid bound to the parameter named LocalText649(), inside
 * the caller's transaction. HasRecord reads one scalar with SQL chosen by
 * DatabaseHelpers.IsPostgres, and RemoveRecord runs a fixed non-query. Both rethrow failures
 * wrapped with a StringTable message.
 */
namespace App.Persistence
{
    using System;
    using System.Data;
    using System.Text;
    using App.Dialogs2;
    using App.DocumentScanning;
    using App.Resources;

    internal class StatusStore: DbAccessBase
    {
        public StatusStore(IDbConnection connection) : base(connection)
        {
        }

        /// <summary>
        /// A null scalar gives false, and a value above zero gives true. The cast needs the scalar
        /// to be a boxed Int32.
        /// </summary>
        public bool HasRecord(Guid CreditorId, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            if (DatabaseHelpers.IsPostgres(this.connection))
            {
                strSql.Append(StringTable.Ecq());
            }
            else
            {
                strSql.Append(StringTable.EcR());
            }
            strSql.Append(StringTable.amN());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, CreditorId);
                    var result = cmd.ExecuteScalar();
                    if (!DatabaseHelpers.IsNull(result))
                    {
                        return ((int)result > 0);
                    }
                    return false;
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ecr(), ex);
            }
        }

        /// <summary>
        /// Binds the Guid and a fixed Int32 0 for parameter CachedString16349(), then executes. The
        /// affected-row count is ignored, so matching no rows is not an error.
        /// </summary>
        public void RemoveRecord(Guid GuidEfrsbObject, IDbTransaction tr)
        {
            var strSql = new StringBuilder();
            strSql.Append(StringTable.EcS());
            strSql.Append(StringTable.Ecs());
            strSql.Append(StringTable.bFy());
            strSql.Append(StringTable.EcT());
            strSql.Append(StringTable.aB());
            try
            {
                using (var cmd = this.connection.CreateCommand())
                {
                    cmd.CommandText = strSql.ToString();
                    cmd.Transaction = tr;

                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.LocalText649(), DbType.Guid, GuidEfrsbObject);
                    DatabaseHelpers.AddTypedParameter(cmd, StringTable.CachedString16349(), DbType.Int32, 0);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception(StringTable.Ect(), ex);
            }
        }
    }
}
