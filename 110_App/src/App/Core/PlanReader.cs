/*
 * Reads invoice rows, invoice line rows and a per-id flag table for one report from the connection
 * passed to the constructor. GetMeasureRecords and GetPlanRecords each build their SQL inline from
 * StringTable fragments and bind the report id and the as-of value. They map rows through a
 * private reader that matches columns by name and skips NULLs. GetFlagsById instead takes a ready
 * command from CreateFlagsCommand and fills a dictionary. Unlike MeasureReader, the as-of value is
 * bound with its time of day intact, and each method rethrows errors as DataAccessException with
 * its own message.
 */
using App.Data4;
using App.Resources;
using DataSync;
using Reports2;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace App.Core
{
    internal class PlanReader
    {
        /// <summary>
        /// The caller owns this connection; the class only creates commands on it and never opens
        /// or disposes it.
        /// </summary>
        private readonly IDbConnection connection;
        public PlanReader(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// Returns an empty list when no rows come back. The query text is assembled before the try
        /// block, so only command creation, execution and reading are wrapped in
        /// DataAccessException.
        /// </summary>
        public List<Invoice> GetMeasureRecords(Guid reportID, DateTime reportAsOf)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.bIV());
            query.AppendLine(StringTable.bIv());
            query.AppendLine(StringTable.LocalText690());
            query.AppendLine(StringTable.bIW());
            query.AppendLine(StringTable.bIm());
            query.AppendLine(StringTable.bIw());
            query.AppendLine(StringTable.bIX());

            var result = new List<Invoice>();
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), reportID, DbType.Guid);
                    // The value is bound as passed, with the time of day included, whereas
                    // MeasureReader binds only the date part.
                    DbAdapterHelper.AddParameter(command, StringTable.afW(), reportAsOf, DbType.DateTime);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var item = ReadInvoice(reader);
                            result.Add(item);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.bIx(), ex);
            }
        }

        /// <summary>
        /// Maps the current row into an Invoice by column name, and unmatched columns and NULLs
        /// leave defaults. Several column names are shared with ReadMeasure in MeasureReader but
        /// land on different properties here: the LocalText699 column goes to Total instead of
        /// Value, and LocalText702 goes to Currency instead of Title.
        /// </summary>
        private Invoice ReadInvoice(IDataReader reader)
        {
            var entity = new Invoice();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    string columnName = reader.GetName(i);
                    if (columnName == StringTable.LocalText696())
                    {
                        entity.Id = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.LocalText697())
                    {
                        entity.CustomerId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.aFI())
                    {
                        entity.Number = reader.GetString(i);
                    }
                    else if (columnName == StringTable.Byu())
                    {
                        entity.Status = reader.GetString(i);
                    }
                    else if (columnName == StringTable.Byv())
                    {
                        entity.Notes = reader.GetString(i);
                    }
                    else if (columnName == StringTable.LocalText699())
                    {
                        entity.Total = reader.GetDecimal(i);
                    }
                    else if (columnName == StringTable.LocalText702())
                    {
                        entity.Currency = reader.GetString(i);
                    }
                    else if (columnName == StringTable.CachedString708())
                    {
                        // Convert.ToByte throws OverflowException for values below 0 or above 255,
                        // and the caller wraps that exception in DataAccessException.
                        entity.Kind = Convert.ToByte(reader.GetValue(i));
                    }
                    else if (columnName == StringTable.Vt())
                    {
                        entity.ParentId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.aFY())
                    {
                        entity.IssuedOn = reader.GetDateTime(i);
                    }
                }
            }

            return entity;
        }

        /// <summary>
        /// Starts with the same three fragments as MeasureReader's plan query, followed by bIY
        /// instead of a location-dependent fragment. The as-of value is bound without truncation.
        /// </summary>
        public List<InvoiceLine> GetPlanRecords(Guid reportID, DateTime reportAsOf)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.bIq());
            query.AppendLine(StringTable.bIR());
            query.AppendLine(StringTable.LocalText691());
            query.AppendLine(StringTable.bIY());

            var result = new List<InvoiceLine>();
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = query.ToString();

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), reportID, DbType.Guid);
                    DbAdapterHelper.AddParameter(command, StringTable.aHH(), reportAsOf, DbType.DateTime);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var item = ReadInvoiceLine(reader);
                            result.Add(item);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.bIy(), ex);
            }
        }

        /// <summary>
        /// Matches the same columns as ReadPlan in MeasureReader but fills InvoiceLine properties,
        /// with the aHU column read into DiscountId and bIU into Amount.
        /// </summary>
        private InvoiceLine ReadInvoiceLine(IDataReader reader)
        {
            var entity = new InvoiceLine();

            for (int i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    string columnName = reader.GetName(i);
                    if (columnName == StringTable.aHu())
                    {
                        entity.Id = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.LocalText696())
                    {
                        entity.ProductId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.aHU())
                    {
                        entity.DiscountId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.bIu())
                    {
                        entity.AddedOn = reader.GetDateTime(i);
                    }
                    else if (columnName == StringTable.bIU())
                    {
                        entity.Amount = reader.GetDecimal(i);
                    }
                }
            }

            return entity;
        }

        /// <summary>
        /// Builds a map from each row's Vt column to its bgI column. A NULL flag reads as false,
        /// and a row whose key column is NULL or absent keeps the key's initial value.
        /// Dictionary.Add throws ArgumentException when two rows share a key; that exception ends
        /// up wrapped in DataAccessException and discards the whole result.
        /// </summary>
        public Dictionary<Guid, bool> GetFlagsById(Guid reportID)
        {
            var result = new Dictionary<Guid, bool>();
            // The command is created before the try block, so a failure while building it is not
            // wrapped in DataAccessException. The using statement below disposes it however
            // execution ends.
            IDbCommand command = CreateFlagsCommand(reportID);
            try
            {
                using (command)
                {
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Reset for every row so values from an earlier row never carry over
                            // into the next entry.
                            Guid key = Guid.Empty;
                            bool flag = false;
                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                if (!reader.IsDBNull(i))
                                {
                                    string columnName = reader.GetName(i);
                                    if (columnName == StringTable.Vt())
                                    {
                                        key = reader.GetGuid(i);
                                    }
                                    else if (columnName == StringTable.bgI())
                                    {
                                        flag = reader.GetBoolean(i);
                                    }
                                }
                            }
                            result.Add(key, flag);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.bIZ(), ex);
            }
        }

        /// <summary>
        /// Returns an undisposed command that the caller must dispose. Only the report id is bound;
        /// there is no date parameter.
        /// </summary>
        private IDbCommand CreateFlagsCommand(Guid reportID)
        {
            var query = new StringBuilder();
            query.AppendLine(StringTable.bIz());
            query.AppendLine(StringTable.biA());
            query.AppendLine(StringTable.bia());

            IDbCommand command = connection.CreateCommand();
            command.CommandText = query.ToString();
            DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), reportID, DbType.Guid);
            return command;
        }
    }
}
