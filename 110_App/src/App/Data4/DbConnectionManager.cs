/*
 * Keeps one process-wide database connection in a static field and switches it between an OleDb
 * file database and a PostgreSQL server, chosen by AppConfig's DbType. OpenConnection is the usual
 * entry point. It reuses the current connection if it is still usable; otherwise it builds a new
 * one through ConnectNpgsql or ConnectOleDb, both of which open it through TryOpen. VerifyDatabase
 * and CheckVersion open the connection, run a session check and compare the version setting stored
 * in the database with the version the app expects. ResetConnection disposes and nulls the shared
 * field, and Reconnect, SetDatabasePath and HandleConnectionException follow it with a fresh
 * OpenConnection for the cases they handle.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;

using AmaCore;
using App.Resources;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Npgsql;

namespace App.Data4
{
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    [System.Runtime.InteropServices.ComVisible(true)]
    public sealed class DbConnectionManager
    {
        #region "Constant and Shared Member Variables"

        /// <summary>
        /// Shared by every member of this class; null means no connection has been built yet or
        /// ResetConnection has run. ConnectNpgsql, ConnectOleDb and CheckVersion replace it.
        /// </summary>
        public static IDbConnection Connection;
        private static log4net.ILog Log = log4net.LogManager.GetLogger(typeof(RecordHelper));

        #endregion

        #region "Public members"

        /// <summary>
        /// Reports the kind from the live connection's exact runtime type; with no connection it
        /// falls back to the configured DbType. An unrecognised connection type throws
        /// ArgumentException instead of returning Unknown.
        /// </summary>
        public static ConnectionKind GetCurrentConnectionKind()
        {
            if (DbConnectionManager.Connection is object)
            {
                if (DbConnectionManager.Connection.GetType().Equals(typeof(OleDbConnection)))
                {
                    return ConnectionKind.OleDb;
                }
                else if (DbConnectionManager.Connection.GetType().Equals(typeof(NpgsqlConnection)))
                {
                    return ConnectionKind.Npgsql;
                }
                else
                {
                    throw new ArgumentException(StringTable.UnknownConnectionType());
                }
            }
            else if (Operators.CompareString(AppConfig.GetInstance().DbType, StringTable.PostgreSqlDbType(), false) == 0)
            {
                return ConnectionKind.Npgsql;
            }
            else
            {
                return ConnectionKind.OleDb;
            }
        }

        /// <summary>
        /// Unlike GetCurrentConnectionKind this never throws. Null or any other type, including
        /// subclasses, since the match is on the exact type, yields Unknown.
        /// </summary>
        public static ConnectionKind GetConnectionKind(IDbConnection connection)
        {
            if (connection is object)
            {
                if (connection.GetType().Equals(typeof(OleDbConnection)))
                {
                    return ConnectionKind.OleDb;
                }
                else if (connection.GetType().Equals(typeof(NpgsqlConnection)))
                {
                    return ConnectionKind.Npgsql;
                }
            }

            return ConnectionKind.Unknown;
        }

        /// <summary>
        /// Returns true at once only for an OleDb connection that is open or an Npgsql connection
        /// that answers the session check. Every other case falls through and builds a new
        /// connection from AppConfig, passing showError on to TryOpen.
        /// </summary>
        public static bool OpenConnection(bool showError = false)
        {
            if (DbConnectionManager.Connection is object)
            {
                if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == ConnectionKind.OleDb)
                {
                    if (DbConnectionManager.Connection.State == ConnectionState.Open)
                    {
                        return true;
                    }
                }
                else if (DbConnectionManager.Connection.State == ConnectionState.Open)
                {
                    using (var cmd = Connection.CreateCommand())
                    {
                        cmd.CommandText = StringTable.SessionCheckQuery();
                        try
                        {
                            cmd.ExecuteNonQuery();
                            return true;
                        }
                        catch (System.IO.IOException ex)
                        {
                            // Only a socket abort or reset beneath the IOException counts as a
                            // dropped session; it is discarded and control falls through to the
                            // reconnect below. Any other IOException, or any other exception type,
                            // propagates to the caller.
                            var soe = ex.InnerException as System.Net.Sockets.SocketException;
                            if (soe is null)
                                throw;
                            var soe_code = soe.SocketErrorCode;
                            if ((soe_code == SocketError.ConnectionAborted) ||
                                (soe_code == SocketError.ConnectionReset))
                            {
                                DbConnectionManager.ResetConnection(); // Close Connection
                            }
                            else
                            {
                                throw;
                            }
                        }
                    }
                }
            }

            if (Operators.CompareString(AppConfig.GetInstance().DbType, StringTable.PostgreSqlDbType(), false) == 0)
            {
                return DbConnectionManager.ConnectNpgsql(AppConfig.GetInstance().DbServer, AppConfig.GetInstance().DbPort, AppConfig.GetInstance().DbName, AppConfig.GetInstance().DbUser, AppConfig.GetInstance().DbPassword, AppConfig.GetInstance().UseSsl, showError);
            }
            else
            {
                return DbConnectionManager.ConnectOleDb(AppConfig.GetInstance().ActiveDatabasePath(), false, showError);
            }
        }

        /// <summary>
        /// Always replaces the shared field with a new NpgsqlConnection. A previous connection of
        /// the other kind is closed first if open; a previous Npgsql one is just overwritten.
        /// Session settings run only after a successful open.
        /// </summary>
        public static bool ConnectNpgsql(string host, string port, string database, string user, string password, bool useSsl, bool showError = false)
        {
            if (DbConnectionManager.Connection is object)
            {
                if (DbConnectionManager.GetCurrentConnectionKind() != ConnectionKind.Npgsql)
                {
                    if (DbConnectionManager.Connection.State == ConnectionState.Open)
                    {
                        DbConnectionManager.Connection.Close();
                    }
                }
            }

            DbConnectionManager.Connection = new NpgsqlConnection(DbConnectionManager.BuildNpgsqlConnectionString(host, port, database, user, password, useSsl));
            bool isOpen = DbConnectionManager.TryOpen(DbConnectionManager.Connection, showError);
            if (isOpen)
            {
                ApplySessionSettings(Connection);
            }

            return isOpen;
        }

        /// <summary>
        /// Does nothing for OleDb or Unknown connections. For Npgsql a failure of the setup command
        /// is logged and swallowed, so callers proceed with default session settings.
        /// </summary>
        public static void ApplySessionSettings(IDbConnection connection)
        {
            if (DbConnectionManager.GetConnectionKind(connection) == ConnectionKind.Npgsql)
            {
                try
                {
                    var command = connection.CreateCommand();
                    command.CommandText = StringTable.SessionSetupCommand();
                    command.ExecuteNonQuery();
                }
                catch (Exception ex)

                {
                    Log.Error(StringTable.SessionSetupFailed(), ex);
                }
            }
        }

        /// <summary>
        /// Interaction.IIf evaluates both arguments, so both connection strings are built before
        /// one is picked. useProviderOptions true selects the provider-option form without the
        /// exclusive-mode part.
        /// </summary>
        public static bool ConnectOleDb(string path, bool useProviderOptions = false, bool showError = false)
        {
            if (Connection is object)
            {
                if (DbConnectionManager.GetCurrentConnectionKind() != ConnectionKind.OleDb)
                {
                    if (DbConnectionManager.Connection.State == ConnectionState.Open)
                        DbConnectionManager.Connection.Close();
                }
            }

            DbConnectionManager.Connection = new OleDbConnection(Conversions.ToString(Interaction.IIf(useProviderOptions, BuildOleDbProviderString(path), DbConnectionManager.BuildOleDbConnectionString(path))));
            return TryOpen(Connection, showError);
        }

        /// <summary>
        /// Unlike TryOpen, a failed Open here throws to the caller, and session settings run only
        /// if the open succeeds.
        /// </summary>
        public static void OpenAndInitialize(IDbConnection connection)
        {
            connection.Open();
            ApplySessionSettings(connection);
        }

        /// <summary>
        /// Opens the connection and turns any failure into false after logging it. The masked copy
        /// of the connection string is prepared before Open, so the catch block can show it to the
        /// user without the OleDb default password or the configured DbPassword.
        /// </summary>
        private static bool TryOpen(IDbConnection connection, bool showError)
        {
            string connStr = string.Empty;
            try
            {
                connStr = connection.ConnectionString.Replace(StringTable.DefaultOleDbPassword(), StringTable.PasswordMask());

                // Masking is skipped when no password is configured, because String.Replace throws
                // on an empty search value.
                if (!string.IsNullOrEmpty(AppConfig.GetInstance().DbPassword))
                    connStr = connStr.Replace(AppConfig.GetInstance().DbPassword, StringTable.PasswordMask());
                connection.Open();
                return true;
            }
            catch (Exception ex)
            {
                if (showError)
                {
                    if (!string.IsNullOrEmpty(connStr))
                        MessageDisplay.ShowWarning(null, StringTable.ConnectionFailedPrefix() + connStr);
                }

                Log.Error(StringTable.ConnectionOpenFailed(), ex);
                return false;
            }
        }

        /// <summary>
        /// Returns an unopened connection and leaves the shared field untouched; the caller owns
        /// and disposes it.
        /// </summary>
        public static IDbConnection CreateNpgsqlConnection(string host, string port, string database, string user, string password, bool useSsl = false)
        {
            return new NpgsqlConnection(BuildNpgsqlConnectionString(host, port, database, user, password, useSsl));
        }

        public static IDbConnection CreateOleDbConnection(string path)
        {
            return new OleDbConnection(DbConnectionManager.BuildOleDbConnectionString(path));
        }

        /// <summary>
        /// Builds an unopened connection of the configured kind with the same settings
        /// OpenConnection would use, without touching the shared field.
        /// </summary>
        public static IDbConnection CreateConfiguredConnection()
        {
            IDbConnection cn = null;
            if (Operators.CompareString(AppConfig.GetInstance().DbType, StringTable.PostgreSqlDbType(), false) == 0)
            {
                string host = AppConfig.GetInstance().DbServer;
                string port = AppConfig.GetInstance().DbPort;
                string database = AppConfig.GetInstance().DbName;
                string user = AppConfig.GetInstance().DbUser;
                string passwd = AppConfig.GetInstance().DbPassword;
                bool ssl = AppConfig.GetInstance().UseSsl;
                cn = DbConnectionManager.CreateNpgsqlConnection(host, port, database, user, passwd, ssl);
            }
            else
            {
                cn = DbConnectionManager.CreateOleDbConnection(AppConfig.GetInstance().ActiveDatabasePath());
            }

            return cn;
        }

        public static void ResetConnection()
        {
            DbConnectionManager.CloseAndDispose(DbConnectionManager.Connection);
            DbConnectionManager.Connection = null;
        }

        /// <summary>
        /// Any exception during teardown is swallowed. Setting the parameter to null affects only
        /// this local copy, so callers must clear their own reference, as ResetConnection does for
        /// the shared field.
        /// </summary>
        public static void CloseAndDispose(IDbConnection connection)
        {
            try
            {
                if (connection is object)
                {
                    connection.Close();
                    // Pools of both providers are cleared whichever kind this connection is.
                    DbConnectionManager.ClearConnectionPools();
                    connection.Dispose();
                    connection = null;
                    // The collect, wait, collect sequence finalizes objects released by Dispose,
                    // and those finalizers may free further objects, before this returns.
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    System.GC.Collect();
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Saves the new path and tries to open it. If that fails, Reconnect clears the saved
        /// replica path and opens again, and the outcome of that second attempt is not reported.
        /// </summary>
        public static void SetDatabasePath(string path)
        {
            DbConnectionManager.ResetConnection();
            AppConfig.GetInstance().SaveReplicaPath(path);
            if (!DbConnectionManager.OpenConnection(false))
            {
                DbConnectionManager.Reconnect();
            }
        }

        public static void Reconnect()
        {
            DbConnectionManager.ResetConnection();
            AppConfig.GetInstance().ClearReplicaPath();
            DbConnectionManager.OpenConnection(false);
        }

        /// <summary>
        /// Order matters: opening must succeed first, then the OleDb file must exist and be
        /// writable, then the version setting must be readable. Each failure shows its own warning
        /// and returns false.
        /// </summary>
        public static bool VerifyDatabase()
        {
            if (!DbConnectionManager.OpenConnection(false))
            {
                return false;
            }
            else if (DbConnectionManager.GetConnectionKind(DbConnectionManager.Connection) == ConnectionKind.OleDb && !System.IO.File.Exists(AppConfig.GetInstance().ActiveDatabasePath()))
            {
                MessageDisplay.ShowWarning(null, StringTable.DatabaseFileMissing() + AppConfig.GetInstance().ActiveDatabasePath());
                return false;
            }
            else if (DbConnectionManager.GetCurrentConnectionKind() == ConnectionKind.OleDb && (System.IO.File.GetAttributes(AppConfig.GetInstance().ActiveDatabasePath()) & System.IO.FileAttributes.ReadOnly) != 0)
            {
                MessageDisplay.ShowWarning(null, StringTable.DatabaseFileReadOnlyPrefix() + AppConfig.GetInstance().ActiveDatabasePath() + StringTable.DatabaseFileReadOnlySuffix());
                return false;
            }

            // This first read only surfaces a read error to the user; CheckVersion below reads the
            // version again to compare it.
            try
            {
                DbConnectionManager.ReadDatabaseVersion();
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
                return false;
            }

            // Only Success passes. NewerVersion, MissingFile and the remaining statuses return
            // false without a message.
            ConnectionStatus tarDb = DbConnectionManager.CheckVersion();
            if (tarDb == ConnectionStatus.OlderVersion)
            {
                MessageDisplay.ShowWarning(null, StringTable.DatabaseOlderThanApp());
                return false;
            }
            else if (tarDb == ConnectionStatus.Success)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Makes sure the shared field holds a connection with a connection string, building a
        /// configured one if needed, and leaves opening it to CheckConnectionVersion.
        /// </summary>
        public static ConnectionStatus CheckVersion()
        {
            if (DbConnectionManager.Connection is null)
            {
                DbConnectionManager.Connection = DbConnectionManager.CreateConfiguredConnection();
            }
            // close connection if unset
            else if (string.IsNullOrEmpty(DbConnectionManager.Connection.ConnectionString))
            {
                DbConnectionManager.CloseAndDispose(DbConnectionManager.Connection);
                DbConnectionManager.Connection = DbConnectionManager.CreateConfiguredConnection();
            }
            return DbConnectionManager.CheckConnectionVersion(DbConnectionManager.Connection);
        }

        /// <summary>
        /// Every kind other than OleDb, including Unknown, goes through the Npgsql check. The
        /// version is then read through ReadDatabaseVersion, which works on the shared Connection
        /// field rather than on the connection parameter.
        /// </summary>
        public static ConnectionStatus CheckConnectionVersion(IDbConnection connection)
        {
            ConnectionStatus tarDb;

            if (DbConnectionManager.GetConnectionKind(connection) == ConnectionKind.OleDb)
            {
                tarDb = DbConnectionManager.CheckOleDbConnection(connection);
            }
            else
            {
                tarDb = DbConnectionManager.CheckNpgsqlConnection(connection);
            }

            if (tarDb != ConnectionStatus.Success)
                return tarDb;

            string aamodVer;
            try
            {
                aamodVer = DbConnectionManager.ReadDatabaseVersion();
            }

            catch (Exception ex)
            {
                Log.Error(ex);
                return ConnectionStatus.Failed;
            }

            try
            {
                AppVersion dbAppVer_ss = new AppVersion(StringTable.AppDbVersion());
                AppVersion cacheDBVer_ss = new AppVersion(aamodVer);

                // Both versions need at least one component, otherwise the result is Failed. If
                // the app constant compares as 5 and the stored value as 6, the result is
                // OlderVersion; 6 against 5 gives NewerVersion, and equal values give Success.
                if (cacheDBVer_ss.GetComponentCount() > 0 && dbAppVer_ss.GetComponentCount() > 0)
                {
                    if (dbAppVer_ss.GetVersion() < cacheDBVer_ss.GetVersion())
                    {
                        return ConnectionStatus.OlderVersion;
                    }
                    else if (dbAppVer_ss.GetVersion() > cacheDBVer_ss.GetVersion())
                    {
                        return ConnectionStatus.NewerVersion;
                    }
                    else if (dbAppVer_ss.GetVersion() == cacheDBVer_ss.GetVersion())
                    {
                        return ConnectionStatus.Success;
                    }
                    else
                    {
                        return ConnectionStatus.Failed;
                    }
                }
                else
                {
                    return ConnectionStatus.Failed;
                }
            }
            catch (Exception ex)
            {
                return ConnectionStatus.Failed;
            }
        }

        /// <summary>
        /// Existence is checked on AppConfig's active database path, not on the data source inside
        /// the given connection. An open connection runs the session check; a closed one is opened,
        /// and ApplySessionSettings does nothing for OleDb.
        /// </summary>
        private static ConnectionStatus CheckOleDbConnection(IDbConnection connection)
        {
            if (!System.IO.File.Exists(AppConfig.GetInstance().ActiveDatabasePath()))
            {
                return ConnectionStatus.MissingFile;
            }

            try
            {
                if (connection.State == ConnectionState.Open)
                {
                    DbConnectionManager.ExecuteSessionCommand(connection);
                }
                else
                {
                    DbConnectionManager.OpenAndInitialize(connection);
                }

                return ConnectionStatus.Success;
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.OleDbCheckFailed(), ex);
                return ConnectionStatus.Failed;
            }
        }

        /// <summary>
        /// PostgreSQL SQLSTATE codes are mapped to specific statuses. A NpgsqlException that is not
        /// a PostgresException carries no SqlState, so errCode is null in that case.
        /// </summary>
        private static ConnectionStatus CheckNpgsqlConnection(IDbConnection connection)
        {
            try
            {
                if (connection.State == ConnectionState.Open)
                {
                    DbConnectionManager.ExecuteSessionCommand(connection);
                }
                else
                {
                    DbConnectionManager.OpenAndInitialize(connection);
                }

                return ConnectionStatus.Success;
            }
            catch (NpgsqlException ex)
            {
                Log.Error(StringTable.NpgsqlCheckFailed(), ex);

                string errCode = (ex as PostgresException)?.SqlState;
                if (Operators.CompareString(errCode, StringTable.PgCodeDatabaseMissing(), false) == 0)
                {
                    return ConnectionStatus.MissingFile;
                }
                else if (Operators.CompareString(errCode, StringTable.PgCodeInvalidCredentials(), false) == 0)
                {
                    return ConnectionStatus.InvalidCredentials;
                }
                else if (Operators.CompareString(errCode, StringTable.PgCodeServerUnavailable(), false) == 0)
                {
                    return ConnectionStatus.ServerUnavailable;
                }
                else
                {
                    return ConnectionStatus.Failed;
                }
            }
            catch (Exception ex)
            {
                Log.Error(StringTable.NpgsqlCheckFailed(), ex);
                return ConnectionStatus.Failed;
            }
        }

        /// <summary>
        /// Runs the session check query and lets any failure propagate; the command is disposed
        /// either way.
        /// </summary>
        public static void ExecuteSessionCommand(IDbConnection connection)
        {
            using (var cmd = connection.CreateCommand())
            {
                cmd.CommandText = StringTable.SessionCheckQuery();
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// The adapter is constructed over the shared field by reference before the setting is
        /// read, and the instance itself is not kept. A DataAccessException is rethrown with the
        /// table message, keeping the original exception's inner exception rather than the
        /// original.
        /// </summary>
        private static string ReadDatabaseVersion()
        {
            try
            {
                _ = new global::App.Data.ScalarQueryAdapter(ref Connection);
                return AppSettings2.GetSettingValue(StringTable.DbVersionSettingKey(), null);
            }
            catch (DataAccessException ex)
            {
                throw new DataAccessException(StringTable.DbVersionReadFailed(), ex.InnerException);
            }
        }

        /// <summary>
        /// An empty path falls back to AppConfig's active database path and an empty password to
        /// the OleDb default. The parts are appended in this fixed order: provider, data source,
        /// exclusive mode, password, tail.
        /// </summary>
        internal static string BuildOleDbConnectionString(string path = null, string password = null)
        {
            if (string.IsNullOrEmpty(path))
            {
                path = AppConfig.GetInstance().ActiveDatabasePath();
            }

            if (string.IsNullOrEmpty(password))
            {
                password = StringTable.DefaultOleDbPassword();
            }

            var strb = new StringBuilder(StringTable.OleDbProvider());
            strb.Append(StringTable.DataSourceKey()).Append(path).Append(StringTable.Separator());
            strb.Append(StringTable.ExclusiveModePart());
            strb.Append(StringTable.PasswordKey()).Append(password).Append(StringTable.Separator());
            strb.Append(StringTable.ConnectionStringTail());
            return strb.ToString();
        }

        /// <summary>
        /// Same fallbacks as BuildOleDbConnectionString, but there is no exclusive-mode part and
        /// the provider option part comes after the password.
        /// </summary>
        internal static string BuildOleDbProviderString(string path = null, string password = null)
        {
            if (string.IsNullOrEmpty(path))
            {
                path = AppConfig.GetInstance().ActiveDatabasePath();
            }

            if (string.IsNullOrEmpty(password))
            {
                password = StringTable.DefaultOleDbPassword();
            }

            var strb = new StringBuilder(StringTable.OleDbProvider());
            strb.Append(StringTable.DataSourceKey()).Append(path).Append(StringTable.Separator());
            strb.Append(StringTable.PasswordKey()).Append(password).Append(StringTable.Separator());
            strb.Append(StringTable.ProviderOptionPart());
            strb.Append(StringTable.ConnectionStringTail());
            return strb.ToString();
        }

        internal static string BuildNpgsqlConnectionString(string host, string port, string database, string user, string password, bool useSsl)
        {
            NpgsqlConnectionStringBuilder connstr_builder = new NpgsqlConnectionStringBuilder();
            connstr_builder.ApplicationName = AppConfig.GetInstance().SignerFooterText;
            connstr_builder.Host = host;
            // int.TryParse always overwrites portNumber, so "5432" gives 5432 and an unparsable
            // value such as "abc" gives 0, which is then stored in Port.
            connstr_builder.Port = 0;
            int portNumber = connstr_builder.Port;
            int.TryParse(port, out portNumber);
            connstr_builder.Port = portNumber;
            connstr_builder.Database = database;
            connstr_builder.Username = user;
            connstr_builder.Password = password;
            // In Npgsql a CommandTimeout of 0 means commands wait without limit. With pooling off,
            // each Open makes a new physical connection.
            connstr_builder.CommandTimeout = 0;
            connstr_builder.Pooling = false;

            // The enum is routed through IIf, which returns Object, so it is cast back via
            // ToInteger; Require when SSL is on, Disable otherwise (Npgsql 4 has no separate SSL flag).
            connstr_builder.SslMode = (Npgsql.SslMode)Conversions.ToInteger(Interaction.IIf(useSsl, Npgsql.SslMode.Require, Npgsql.SslMode.Disable));

            return connstr_builder.ConnectionString;
        }

        /// <summary>
        /// Only the innermost exception is examined, and matches are on exact types. Socket errors
        /// only reset, leaving the next OpenConnection to rebuild the connection.
        /// NotSupportedException and DataException reset and reopen only when the message matches
        /// the table strings, while ObjectDisposedException always resets and reopens.
        /// </summary>
        public static void HandleConnectionException(Exception exception)
        {
            var ex = exception.GetBaseException();
            if (ex is object)
            {
                if (ex.GetType().Equals(typeof(SocketException)))
                {
                    DbConnectionManager.ResetConnection();
                }
                else if (ex.GetType().Equals(typeof(NotSupportedException)))
                {
                    if (new[] { StringTable.NotSupportedMessage1(), StringTable.NotSupportedMessage2() }.Contains(ex.Message))
                    {
                        DbConnectionManager.ResetConnection();
                        DbConnectionManager.OpenConnection(false);
                    }
                }
                else if (ex.GetType().Equals(typeof(ObjectDisposedException)))
                {
                    DbConnectionManager.ResetConnection();
                    DbConnectionManager.OpenConnection(false);
                }
                else if (ex.GetType().Equals(typeof(DataException)))
                {
                    if (ex.Message.Contains(StringTable.ConnectionClosedMessage()))
                    {
                        DbConnectionManager.ResetConnection();
                        DbConnectionManager.OpenConnection(false);
                    }
                }
            }
        }

        /// <summary>
        /// Each provider is cleared in its own try block, so a failure in one does not skip the
        /// other, and any failure is ignored.
        /// </summary>
        public static void ClearConnectionPools()
        {
            try
            {
                Npgsql.NpgsqlConnection.ClearAllPools();
            }
            catch (Exception ex)
            {
            }

            try
            {
                System.Data.OleDb.OleDbConnection.ReleaseObjectPool();
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Unknown (0) is what GetConnectionKind returns for null or an unrecognised type.
        /// </summary>
        public enum ConnectionKind : int
        {
            Unknown = 0,
            OleDb = 1,
            Npgsql = 2
        }

        /// <summary>
        /// Success means the session check passed and the stored version equals the app's.
        /// VerifyDatabase treats every other value as a failure.
        /// </summary>
        public enum ConnectionStatus : int
        {
            Failed = 0,
            MissingFile = 1,
            NewerVersion = 2,
            OlderVersion = 3,
            Success = 4,
            InvalidCredentials = 5,
            ServerUnavailable = 6
        }

        #endregion
    }
}
