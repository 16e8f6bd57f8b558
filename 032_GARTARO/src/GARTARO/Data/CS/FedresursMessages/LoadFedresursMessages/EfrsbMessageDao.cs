using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages.DataSet;
using OBVEVO.Data;
using OBVEVO.Domain.Efrsb;

namespace GARTARO.Data.CS.FedresursMessages.LoadFedresursMessages
{
    /// <summary>
    /// Reads the debtors whose EFRSB messages are loaded and keeps the loaded messages (ElrolorMessages).
    /// </summary>
    public class EfrsbMessageDao
    {
        private readonly IDbConnection conn;

        public EfrsbMessageDao(IDbConnection conn)
        {
            this.conn = conn;
        }

        /// <summary>
        /// The debtors with their codes and the newest revision already kept (-1 when none is).
        /// </summary>
        public FedresursDebtorDS LoadDebtors(IEnumerable<Guid> debtorIds)
        {
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = "SELECT d.deptor_id AS debtor_id, d.name AS debtor_name, d.inn, d.ogrn, d.snils, " +
                                          "COALESCE((SELECT MAX(m.revision) FROM ElrolorMessages m WHERE m.debtor_id = d.deptor_id), -1) AS revision " +
                                          "FROM Deptor d WHERE d.deptor_id = ANY(@ids)";
                    IDbDataParameter ids = command.CreateParameter();
                    ids.ParameterName = "@ids";
                    ids.Value = debtorIds.ToArray();
                    command.Parameters.Add(ids);

                    var result = new FedresursDebtorDS();
                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.TableMappings.Add("Table", "FedresursDebtor");
                    adapter.SelectCommand = command;
                    adapter.Fill(result);
                    return result;
                }
            }
            catch (Exception e)
            {
                throw new DAOException("Ошибка при получении должников для загрузки сообщений ЕФРСБ", e);
            }
        }

        /// <summary>
        /// The manager's INN, or null when the manager is not found.
        /// </summary>
        public string GetManagerInn(Guid managerId)
        {
            try
            {
                using (IDbCommand command = conn.CreateCommand())
                {
                    command.CommandText = "SELECT inn FROM Manager WHERE manager_id = @id";
                    command.AddWithValue("@id", managerId);
                    return command.ExecuteScalar() as string;
                }
            }
            catch (Exception e)
            {
                throw new DAOException("Ошибка при получении ИНН управляющего", e);
            }
        }

        /// <summary>
        /// Keeps the messages, all or none.
        /// </summary>
        public void SaveMessages(List<FedresursMessageRecord> messages)
        {
            IDbTransaction transaction = conn.BeginTransaction();
            try
            {
                foreach (var message in messages)
                {
                    using (IDbCommand command = conn.CreateCommand())
                    {
                        command.Transaction = transaction;
                        command.CommandText = "INSERT INTO ElrolorMessages (debtor_id, revision, body, publish_date, message_type, message_number, message_guid, arbitral_decree_type) " +
                                              "VALUES (@debtor_id, @revision, @body, @publish_date, @message_type, @message_number, @message_guid, @arbitral_decree_type)";
                        Guid messageGuid;
                        command.AddWithValue("@debtor_id", message.DebtorId);
                        command.AddWithValue("@revision", message.Revision);
                        command.AddWithValue("@body", (object)message.Body ?? DBNull.Value);
                        command.AddWithValue("@publish_date", message.PublishDate);
                        command.AddWithValue("@message_type", (object)message.MessageType ?? DBNull.Value);
                        command.AddWithValue("@message_number", (object)message.MessageNumber ?? DBNull.Value);
                        command.AddWithValue("@message_guid", Guid.TryParse(message.MessageGuid, out messageGuid) ? (object)messageGuid : DBNull.Value);
                        command.AddWithValue("@arbitral_decree_type", message.MessageArbitralDecreeType);
                        command.ExecuteNonQuery();
                    }
                }
                transaction.Commit();
            }
            catch (Exception e)
            {
                transaction.Rollback();
                throw new DAOException("Ошибка при сохранении сообщений ЕФРСБ", e);
            }
        }
    }
}
