/*
 * Loads two lists of rows for a report item from the connection passed to the constructor: one is
 * mapped into Order objects and the other into OrderItem objects. Each public method builds its
 * SQL text from StringTable fragments and binds the report item id and the report date with the
 * time of day removed. It then runs the command and maps every row through a private reader method
 * that matches columns by name. The isLocation flag swaps exactly one fragment of each query. Any
 * failure while creating, running or reading a command is rethrown as a DataAccessException that
 * wraps the original exception.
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
    internal class MeasureReader
    {
        /// <summary>
        /// The connection is used as given. This class creates commands on it but never opens,
        /// closes or disposes it, so the caller must supply it in a state that can run commands.
        /// </summary>
        private IDbConnection connection;

        public MeasureReader(IDbConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// AppendLine puts each fragment on its own line of the command text. The order of appends
        /// is the order of the SQL, and only the fragment chosen by isLocation differs between the
        /// two variants.
        /// </summary>
        private static string GetMeasuresQuery(bool isLocation)
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.bIL());
            query.AppendLine(StringTable.bIl());
            query.AppendLine(StringTable.bIM());
            query.AppendLine(StringTable.LocalText690());
            query.AppendLine(StringTable.LocalText691());
            query.AppendLine(StringTable.bIm());
            if (isLocation)
            {
                query.AppendLine(StringTable.bIN());
            }
            else
            {
                query.AppendLine(StringTable.bIn());
            }
            query.AppendLine(StringTable.bIO());
            query.AppendLine(StringTable.bIo());

            return query.ToString();
        }

        /// <summary>
        /// Returns an empty list, not null, when the query yields no rows. The list is returned
        /// only after the reader finishes, so a failure partway through discards the rows read so
        /// far.
        /// </summary>
        public List<Order> GetMeasures(Guid reportItemId, DateTime reportDate, bool isLocation)
        {
            var result = new List<Order>();
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = GetMeasuresQuery(isLocation);

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), reportItemId, DbType.Guid);
                    // Only the date part is sent, so a report date with a time of 15:30 is bound
                    // as midnight of the same day, and all times within one day give the same
                    // result.
                    DbAdapterHelper.AddParameter(command, StringTable.bIP(), reportDate.Date, DbType.DateTime);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var item = ReadMeasure(reader);
                            // A row with a parent order id gets Channel 3 whatever the channel
                            // column held, because this assignment runs after ReadMeasure has
                            // already filled Channel from the row.
                            if (item.ParentOrderId.HasValue)
                            {
                                item.Channel = 3;
                            }

                            result.Add(item);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // The original exception is kept as the inner exception, so callers catch one type
                // while the database error stays available.
                throw new DataAccessException(StringTable.bIp(), ex);
            }
        }

        /// <summary>
        /// Builds an Order from the current row by walking every column and matching its name
        /// against StringTable values. Columns with no matching name are ignored and NULL columns
        /// are skipped, so the related property keeps whatever default Order gives it. If two
        /// columns carry the same matching name, the later one wins.
        /// </summary>
        private Order ReadMeasure(IDataReader reader)
        {
            var entity = new Order();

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
                        entity.AccountId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.LocalText699())
                    {
                        entity.Value = reader.GetDecimal(i);
                    }
                    else if (columnName == StringTable.aFY())
                    {
                        entity.ClosedOn = reader.GetDateTime(i);
                    }
                    else if (columnName == StringTable.bIQ())
                    {
                        entity.ReturnId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.aFI())
                    {
                        entity.Reference = reader.GetString(i);
                    }
                    else if (columnName == StringTable.LocalText702())
                    {
                        entity.Title = reader.GetString(i);
                    }
                    else if (columnName == StringTable.CachedString708())
                    {
                        // Convert.ToByte accepts any numeric column type but throws
                        // OverflowException for values outside 0 to 255, and GetMeasures then
                        // wraps that exception.
                        entity.Status = Convert.ToByte(reader.GetValue(i));
                    }
                    else if (columnName == StringTable.azL())
                    {
                        entity.Channel = Convert.ToByte(reader.GetValue(i));
                    }
                    else if (columnName == StringTable.LocalText700())
                    {
                        entity.DueOn = reader.GetDateTime(i);
                    }
                    else if (columnName == StringTable.agD())
                    {
                        entity.ParentOrderId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.LocalText698())
                    {
                        entity.BatchId = reader.GetGuid(i);
                    }
                    else if (columnName == StringTable.azP())
                    {
                        // The version column may come back as any integer width, and each case
                        // assigns it to Version. A value of any other runtime type, such as
                        // decimal, leaves Version unassigned.
                        switch (reader.GetValue(i))
                        {
                            case byte byteValue:
                                entity.Version = byteValue;
                                break;
                            case short shortValue:
                                entity.Version = shortValue;
                                break;
                            case int intValue:
                                entity.Version = intValue;
                                break;
                            case long longValue:
                                entity.Version = longValue;
                                break;
                        }
                    }
                    else if (columnName == StringTable.CachedString773())
                    {
                        // Handled the same way as the version column: byte, short, int and long
                        // values are accepted, and any other runtime type leaves Sequence
                        // unassigned.
                        switch (reader.GetValue(i))
                        {
                            case byte byteValue:
                                entity.Sequence = byteValue;
                                break;
                            case short shortValue:
                                entity.Sequence = shortValue;
                                break;
                            case int intValue:
                                entity.Sequence = intValue;
                                break;
                            case long longValue:
                                entity.Sequence = longValue;
                                break;
                        }
                    }
                }
            }

            return entity;
        }

        /// <summary>
        /// Built the same way as the measures query. Its first three fragments are also the first
        /// three of PlanReader.GetPlanRecords, and isLocation again swaps a single fragment.
        /// </summary>
        private static string GetPlansQuery(bool isLocation)
        {
            StringBuilder query = new StringBuilder();
            query.AppendLine(StringTable.bIq());
            query.AppendLine(StringTable.bIR());
            query.AppendLine(StringTable.LocalText691());
            if (isLocation)
            {
                query.AppendLine(StringTable.bIr());
            }
            else
            {
                query.AppendLine(StringTable.bIS());
            }
            query.AppendLine(StringTable.bIs());
            query.AppendLine(StringTable.bIT());

            return query.ToString();
        }

        /// <summary>
        /// Mirrors GetMeasures but maps rows into OrderItem objects with no post-processing. It
        /// binds the date under a different parameter name and reports failures with its own
        /// message.
        /// </summary>
        public List<OrderItem> GetPlans(Guid reportItemId, DateTime reportDate, bool isLocation)
        {
            var result = new List<OrderItem>();
            try
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = GetPlansQuery(isLocation);

                    DbAdapterHelper.AddParameter(command, StringTable.LocalText649(), reportItemId, DbType.Guid);
                    // As in GetMeasures, the time of day is dropped before binding, so any time on
                    // a given day gives the same parameter value.
                    DbAdapterHelper.AddParameter(command, StringTable.aHH(), reportDate.Date, DbType.DateTime);

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var item = ReadPlan(reader);
                            result.Add(item);
                        }
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new DataAccessException(StringTable.bIt(), ex);
            }
        }

        /// <summary>
        /// Uses the same name-matching scheme as ReadMeasure with a shorter column set. The
        /// LocalText696 column fills ProductId here, while ReadMeasure reads it into Id.
        /// </summary>
        private OrderItem ReadPlan(IDataReader reader)
        {
            var entity = new OrderItem();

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
                    else if (columnName == StringTable.bIU())
                    {
                        entity.Price = reader.GetDecimal(i);
                    }
                    else if (columnName == StringTable.bIu())
                    {
                        entity.CreatedOn = reader.GetDateTime(i);
                    }
                    else if (columnName == StringTable.aHU())
                    {
                        entity.CouponId = reader.GetGuid(i);
                    }
                }
            }

            return entity;
        }
    }
}
