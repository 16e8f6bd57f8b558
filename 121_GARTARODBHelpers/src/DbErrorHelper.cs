/*
 * Sorts exceptions from the OLE DB and Npgsql providers into a few named kinds. It matches
 * HRESULT, SQLState and native error codes, socket error codes, exact messages or the name of the
 * method that threw. Each method returns false for null or for exceptions of other types instead
 * of throwing. IsPGConnectionShouldRestart combines the four PostgreSQL checks.
 */
using log4net;
using System;
using System.Data.OleDb;
using System.IO;
using System.Net.Sockets;
using Npgsql;

namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Класс помогает идентифицировать различные типы ошибок работы с БД
    /// </summary>
    public static class DbErrorHelper
    {
        private const int HRES_UNAUTHORIZED_ACCESS = unchecked((int)0x80004005); //-2147467259
        private const int HRES_FILE_OR_DATABASE_NOT_FOUND = unchecked((int)0x80040E37); //-2147217865

        /// <summary>
        /// Only the first entry of Errors is examined. The result is true for exactly two
        /// HRESULT/SQLState/native-error combinations; any other combination, or an empty Errors
        /// list, gives false.
        /// </summary>
        public static bool IsOleDbInternetConnectionLost(Exception ex)
        {
            if (!(ex is OleDbException)) return false;
            var dbEx = ex as OleDbException;
            if (dbEx.HResult == HRES_UNAUTHORIZED_ACCESS && dbEx.Errors.Count > 0)
            {
                var err = dbEx.Errors[0];
                if (err.SQLState == "3077" && err.NativeError == -534250774)
                {
                    return true;
                }
            }

            if (dbEx.HResult == HRES_FILE_OR_DATABASE_NOT_FOUND && dbEx.Errors.Count > 0)
            {
                var err = dbEx.Errors[0];
                if (err.SQLState == "3078" && err.NativeError == -524420377)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Uses the same first-error test as the method above, with a third SQLState under
        /// HRES_UNAUTHORIZED_ACCESS and the same native error value as the first case there.
        /// </summary>
        public static bool IsOleDbBlockedByAnotherUser(Exception ex)
        {
            if (!(ex is OleDbException)) return false;
            var dbEx = ex as OleDbException;

            if (dbEx.HResult == HRES_UNAUTHORIZED_ACCESS && dbEx.Errors.Count > 0)
            {
                var err = dbEx.Errors[0];
                if (err.SQLState == "3008" && err.NativeError == -534250774)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Проверяет, что ошибка означает, что необходимо пересоздать подключение к БД Postgresql
        /// </summary>
        public static bool IsPGConnectionShouldRestart(Exception ex)
        {
            // The checks run left to right and stop at the first one that matches.
            return IsPGInternetConnectionLost(ex) ||
                   IsPGBackendNotRecognizedResponse(ex) ||
                   IsPGBufferShouldBeCleaned(ex) ||
                   IsPGDataReaderOpenedByAnotherThread(ex);
        }

        public static bool IsPGInternetConnectionLost(Exception ex)
        {
            if (ex is IOException || ex is NpgsqlException)
            {
                // The socket error must sit exactly two levels down, at
                // ex.InnerException.InnerException. A SocketException as the direct inner
                // exception, or deeper than two levels, is not recognised.
                var innerEx = ex.InnerException?.InnerException as SocketException;
                if (innerEx != null)
                {
                    var socketError = innerEx.SocketErrorCode;
                    // Only these three codes count; any other socket error, such as TimedOut,
                    // gives false.
                    if (socketError == SocketError.ConnectionReset ||
                        socketError == SocketError.NotConnected ||
                        socketError == SocketError.ConnectionRefused)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public static bool IsPGDataReaderOpenedByAnotherThread(Exception ex)
        {
            // This is an exact, case-sensitive comparison with the English message text, so a
            // localised or reworded message is not matched.
            return (ex is NpgsqlException || ex is InvalidOperationException) && ex.Message == "There is already an open DataReader associated with this Command which must be closed first.";
        }
        
        private static bool IsPGBufferShouldBeCleaned(Exception ex)
        {
            // TargetSite is the method that threw; the match depends only on that method's name,
            // not on its declaring type.
            return ex is NotSupportedException && ex.TargetSite != null && ex.TargetSite.Name == "ClearReadBufferBeforeWrite";
        }

        private static bool IsPGBackendNotRecognizedResponse(Exception ex)
        {
            return ex is NotSupportedException && ex.Message != null && ex.Message.StartsWith("Backend sent unrecognized response type");
        }
    }
}
