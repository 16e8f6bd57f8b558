/*
 * Runs one parameterized SQL statement for a new main managed procedure id on the given
 * connection, inside the transaction if one is given. Any failure while running it is wrapped in a
 * DataAccessException.
 */
using App.Data4;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace DataSync
{
    [ComVisible(true)]
    public class RecordDeleter
    {
        public RecordDeleter()
        {
        }

        public static void Delete(Guid newMainManProcId, IDbConnection connection, IDbTransaction transaction = null)
        {

            // Only the connection is checked; a null transaction leaves the command without one.
            if (connection == null)
            {
                throw new ArgumentNullException(StringTable.ConnectionArgumentName());
            }

            string copyDirMovedObjsByMainManProcId = StringTable.CopyDirMovedObjsByMainManProcIdSql();
            try
            {
                IDbCommand dbCommand = connection.CreateCommand();
                // The using block disposes the command whether the statement succeeds or throws.
                using (dbCommand)
                {

                    dbCommand.CommandText = copyDirMovedObjsByMainManProcId;
                    dbCommand.Transaction = transaction;
                    DbAdapterHelper.AddParameter(dbCommand, StringTable.LocalText649(), newMainManProcId, DbType.Guid);
                    dbCommand.ExecuteNonQuery();
                }
            }
            catch (Exception ex1)
            {
                // The argument check is outside the try, so ArgumentNullException reaches the
                // caller unwrapped. Errors from creating or running the command become
                // DataAccessException, with the original as inner exception.
                ProjectData.SetProjectError(ex1);
                Exception ex = ex1;
                throw new DataAccessException(StringTable.CopyDirMovedObjsFailedMessage(), ex);
            }
        }
    }
}
