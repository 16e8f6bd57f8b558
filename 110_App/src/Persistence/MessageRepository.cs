/*
 * Reads a case's context, its message list and a registered-message count through one shared
 * IDbConnection. Each method builds its command, runs it, maps the results by column position and
 * wraps any failure in DataMappingException with a Russian message, so callers handle one
 * exception type. Commands and readers are disposed here. The methods never open, close or dispose
 * the connection, so it must be usable whenever they are called.
 */
using OBVEVO.Domain.Efrsb;

using App.DocumentScanning;

using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace Persistence
{
    internal class MessageRepository
    {
        private IDbConnection dbConnection;

        public MessageRepository(IDbConnection dbConnection)
        {
            this.dbConnection = dbConnection;
        }

        /// <summary>
        /// Returns null when no row matches, and uses only the first row when several match. The
        /// joins are inner joins, so a case that lacks its appointee or debtor row also yields
        /// null.
        /// </summary>
        public MessageContext FindContext(Guid arbitrationCaseId)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(" SELECT");
            stringBuilder.Append(" rms.result_method_section_id,");
            stringBuilder.Append(" rms.debtor_id,");
            stringBuilder.Append(" app.f1 AS case_number,");
            stringBuilder.Append(" app.inn AS manager_inn,");
            stringBuilder.Append(" app.f3 AS manager_name,");
            stringBuilder.Append(" deb.inn,");
            stringBuilder.Append(" deb.f3 AS debtor_name");
            stringBuilder.Append(" FROM");
            stringBuilder.Append(" result_method_section AS rms");
            stringBuilder.Append(" JOIN outer_cob.appointereds AS app ON (app.result_method_section_id = rms.result_method_section_id)");
            stringBuilder.Append(" JOIN outer_cob.debtors AS deb ON (rms.debtor_id = deb.debtor_id)");
            stringBuilder.Append(" WHERE");
            stringBuilder.Append(" rms.arbitration_case_id = @in_arbitration_case_id");
            try
            {
                using (IDbCommand dbCommand = this.dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddTypedParameter(dbCommand, "in_arbitration_case_id", DbType.Guid, arbitrationCaseId);
                    using (IDataReader dataReader = dbCommand.ExecuteReader())
                    {
                        if (!dataReader.Read()) return null;
                        MessageContext context = new MessageContext();
                        context.SetCaseId(arbitrationCaseId);
                        // Values are read by ordinal from the SELECT list above, not by column
                        // name, so reordering or inserting a column shifts what each setter
                        // receives. Ordinals 0 and 1 must be non-null because GetGuid is called on
                        // them unchecked.
                        context.SetManagerId(
                            dataReader.GetGuid(0));
                        context.SetDebtorId(
                            dataReader.GetGuid(1));
                        // Null columns are skipped and their fields stay null, which makes the
                        // form hide them.
                        if (!dataReader.IsDBNull(2))
                        {
                            context.SetManagerName(
                                dataReader.GetString(2));
                        }
                        if (!dataReader.IsDBNull(3))
                        {
                            context.SetDebtorName(
                                dataReader.GetString(3));
                        }
                        if (!dataReader.IsDBNull(4))
                        {
                            context.SetCaseNumber(
                                dataReader.GetString(4));
                        }
                        if (!dataReader.IsDBNull(5))
                        {
                            context.SetCourtName(
                                dataReader.GetString(5));
                        }
                        if (!dataReader.IsDBNull(6))
                        {
                            context.SetProcedureType(
                                dataReader.GetString(6));
                        }
                        return context;
                    }
                }
            }
            catch (Exception ex)
            {
                // Wrapping keeps the provider's exception as InnerException for logging.
                throw new DataMappingException(
                    "Ошибка при получении сведений о должнике.", ex);
            }
        }

        /// <summary>
        /// The Guid argument is handed to the helper as the value for the view's debtor_id column.
        /// Records are added in the order the reader yields them.
        /// </summary>
        public List<FedresursMessageRecord> FindMessages(Guid arbitrationCaseId)
        {
            List<FedresursMessageRecord> records =
                new List<FedresursMessageRecord>();
            string[] columnNames =
                {
      "message_id"
      , "debtor_id"
      , "revision"
      , "date_publication_efrsb"
      , "message_type"
      , "message_number"
      , "xml"
    };
            // The command is built outside the try, so a failure while building it is not wrapped.
            // The using below still disposes the command after the reader.
            var cmd = DatabaseHelpers.CreateGuidCommandForColumns(dbConnection,
                "outer_cob.v_messages_by_arbitration_case", columnNames,
                "debtor_id", arbitrationCaseId);
            try
            {
                using (cmd)
                using (IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var m = new FedresursMessageRecord();
                        m.MessageId = reader.GetInt32(0);
                        m.DebtorId = reader.GetGuid(1);
                        m.Revision = reader.GetInt32(2);
                        // A null publish date leaves PublishDate at its default. The string
                        // columns after it are read unchecked, so a null in any of them fails the
                        // whole read.
                        if (!reader.IsDBNull(3))
                        {
                            m.PublishDate = reader.GetDateTime(3);
                        }
                        m.MessageType = reader.GetString(4);
                        m.MessageNumber = reader.GetString(5);
                        m.Body = reader.GetString(6);
                        records.Add(m);
                    }
                    // No matching rows gives an empty list, not null.
                    return records;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(
                    "Ошибка при получении сообщений ЕФРСБ.", ex);
            }
        }

        /// <summary>
        /// Counts rows of v_manager_report_results whose result_method_section_id equals the
        /// argument. When IsPostgres is true the view comes from the outer_cob schema, otherwise
        /// from outer_cob_log; only the FROM clause differs.
        /// </summary>
        public int CountMessages(Guid arbitrationCaseId)
        {
            StringBuilder stringBuilder = new StringBuilder();

            if (DatabaseHelpers.IsPostgres(dbConnection))
            {
                stringBuilder.Append(
                    " SELECT count(1) FROM outer_cob.v_manager_report_results");
            }
            else
            {
                stringBuilder.Append(
                " SELECT count(1) FROM outer_cob_log.v_manager_report_results");
            }

            stringBuilder.Append(
                " WHERE result_method_section_id = @in_result_method_section_id");
            try
            {
                using (IDbCommand dbCommand = this.dbConnection.CreateCommand())
                {
                    dbCommand.CommandText = stringBuilder.ToString();
                    DatabaseHelpers.AddTypedParameter(dbCommand, "in_result_method_section_id", DbType.Guid, arbitrationCaseId);
                    object obj = dbCommand.ExecuteScalar();
                    // A null or DBNull scalar gives 0. Convert.ToInt32 accepts a 64-bit count such
                    // as PostgreSQL's bigint, but a count above int.MaxValue throws
                    // OverflowException, which the catch wraps.
                    if (!DatabaseHelpers.IsNull(obj)) return Convert.ToInt32(obj);
                    return 0;
                }
            }
            catch (Exception ex)
            {
                throw new DataMappingException(
                    "Ошибка при получении количества зарегистрированных сообщений.", ex);
            }
        }
    }
}
