/*
 * Loads one manager procedure row by id into an AccountRecord, using a by-id command from
 * DBCommandsHelper with the table and id column names taken from StringTable. The constructor
 * takes the connection once, each call reuses it, and the caller's transaction is attached to the
 * command. AppointmentScheduler parses the Note column filled here as JSON settings.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;
using App.Resources;

namespace Contacts
{
    class ManagerProcedureReader
    {
        /// <summary>
        /// This class does not own the connection: it is never opened, closed or disposed here.
        /// </summary>
        private IDbConnection connection;

        public ManagerProcedureReader(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Reads only the first row and returns null when no row matches. Each column is matched by
        /// name, and database nulls are skipped so their fields keep defaults. Any error, including
        /// a type mismatch on a recognised column, is rethrown as an ApplicationException with the
        /// original as the inner exception.
        /// </summary>
        public DataAccess2.AccountRecord LoadManagerProcedure(Guid id, IDbTransaction transaction)
        {
            try
            {
                IDbCommand command = DBCommandsHelper.GetByIdCommand(connection, StringTable.cVd(), StringTable.adq(), id);
                command.Transaction = transaction;
                using (command)
                {
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            DataAccess2.AccountRecord account = new DataAccess2.AccountRecord();
                            for (int index = 0; index < reader.FieldCount; index++)
                            {
                                if (!reader.IsDBNull(index))
                                {
                                    string column = reader.GetName(index);
                                    // The same StringTable name serves as the id column in the
                                    // command and as the AccountId column here.
                                    if (column == StringTable.adq())
                                    {
                                        account.AccountId(reader.GetGuid(index));
                                    }
                                    else if (column == StringTable.CachedString748())
                                    {
                                        account.SubjectId(reader.GetGuid(index));
                                    }
                                    else if (column == StringTable.BeH())
                                    {
                                        account.FirstName(reader.GetString(index));
                                    }
                                    else if (column == StringTable.apH())
                                    {
                                        account.LastName(reader.GetString(index));
                                    }
                                    else if (column == StringTable.aii())
                                    {
                                        account.Email(reader.GetString(index));
                                    }
                                    else if (column == StringTable.aQd())
                                    {
                                        account.Phone(reader.GetString(index));
                                    }
                                    else if (column == StringTable.aiS())
                                    {
                                        account.City(reader.GetString(index));
                                    }
                                    else if (column == StringTable.Ckp())
                                    {
                                        account.IsEnabled(reader.GetBoolean(index));
                                    }
                                    else if (column == StringTable.cVE())
                                    {
                                        account.Note(reader.GetString(index));
                                    }
                                }
                            }
                            return account;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException(StringTable.cVe(), ex);
            }
            // Reached only when reader.Read() finds no row.
            return null;
        }
    }
}
