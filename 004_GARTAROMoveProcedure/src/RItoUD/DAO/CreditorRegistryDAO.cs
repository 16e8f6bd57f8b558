/*
 * Copies the creditor rows of a procedure's register into another procedure within the caller's
 * transaction. GetCreditorRegistryForCopy reads the key and chain ids of every row of the old
 * procedure. CopyCreditorRegistry duplicates one row under a fresh GUID and new manproc_id, with
 * its chain columns blank. UpdateRegistryIds afterwards re-links root, previous and next using new
 * ids, so it runs after the rows it points to have been copied. The new registry ids are what
 * CreditorClaimDAO.CopyClaim needs to attach copied claims. All methods share the constructor's
 * connection and rethrow failures as ApplicationException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using GARTARO.DBHelpers;
using GARTARO.MoveProcedure.RItoUD.Models;

namespace GARTARO.MoveProcedure.RItoUD.DAO
{
    internal class CreditorRegistryDAO
    {
        /// <summary>
        /// Shared by every method and never opened or disposed here.
        /// </summary>
        private IDbConnection _conn;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn">Подключение к бд</param>
        public CreditorRegistryDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Получить список идентификаторов записей о кредиторах для существующей процедуры
        /// </summary>
        /// <param name="oldManprocId">Идентификатор существующей процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Список идентификаторов записей о кредиторах</returns>
        public IEnumerable<CreditorRegistryIds> GetCreditorRegistryForCopy(Guid oldManprocId, IDbTransaction tr)
        {
            StringBuilder sqlText = new StringBuilder();
            // This SELECT lists next_id before prev_id, unlike the other chain queries. The reader
            // indexes below follow this order: 2 is next and 3 is prev.
            sqlText.Append("SELECT registry_id, root_id, next_id, prev_id FROM CreditorRegistry ");
            sqlText.Append("WHERE manproc_id = @manproc_id");

            try
            {
                List<CreditorRegistryIds> creditors = new List<CreditorRegistryIds>();
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    // Joins the caller's transaction, so the read sees uncommitted changes made
                    // earlier in it.
                    command.Transaction = tr;
                    DBCommandsHelper.AddParameterWithValue(command, "@manproc_id", DbType.Guid, oldManprocId);
                    using (IDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            CreditorRegistryIds cred = new CreditorRegistryIds();
                            cred.RegistryId = reader.GetGuid(0);
                            // root_id is read without a null check. A NULL there makes GetGuid
                            // throw and fails the whole load.
                            cred.RootId = reader.GetGuid(1);
                            // next_id and prev_id are NULL at the ends of a chain and are then
                            // left unset.
                            if (!reader.IsDBNull(2))
                                cred.NextId = reader.GetGuid(2);
                            if (!reader.IsDBNull(3))
                                cred.PrevId = reader.GetGuid(3);
                            creditors.Add(cred);
                        }
                    }
                }
                return creditors;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при загрузке записей о кредиторах реестра, для копирования.", ex);
            }
        }

        /// <summary>
        /// Скопировать запись о кредиторе реестра
        /// </summary>
        /// <param name="oldRegistryId">Идентификатор копируемой записи о кредиторе реестра</param>
        /// <param name="newManprocId">Идентификатор новой процедуры</param>
        /// <param name="tr">Текущая транзакция</param>
        /// <returns>Новый идентификатор записи о кредиторе реестра</returns>
        public Guid CopyCreditorRegistry(Guid oldRegistryId, Guid newManprocId, IDbTransaction tr)
        {
            // The new id is generated on the client and returned without reading it back.
            Guid newRegistryId = Guid.NewGuid();

            StringBuilder sqlText = new StringBuilder();

            bool isMsAccess = DBCommandsHelper.IsMSAccess(_conn);

            // note and name are bracketed for Access. The same variables feed both lists, so the
            // INSERT and SELECT columns stay aligned.
            var noteField = isMsAccess ? "[note]" : "note";
            var nameField = isMsAccess ? "[name]" : "name";

            // INSERT ... SELECT copies the row in the database. The two column lists must match
            // one to one in the same order.
            sqlText.Append("INSERT INTO CreditorRegistry (");
            sqlText.Append("registry_id, contact_id, building_id, creditor_no, number_line, date_in, ");
            sqlText.AppendFormat("queue, part, {0}, {1}, address, address_post, requisites, account, ", noteField, nameField);
            sqlText.Append("director, manproc_id, root_id, prev_id, next_id, move_note, is_moved, save_changed_date, ");
            sqlText.Append("creditor_bank_name, creditor_bank_bik, creditor_bank_korrschet, creditor_bank_schet, creditor_bank_branch_name, creditor_bank_licschet, ");
            sqlText.Append("creditor_bank_is_structured, creditor_bank_requisites) ");
            sqlText.Append("SELECT ");
            // building_id, root_id, prev_id and next_id are written as NULL, and manproc_id takes
            // the new procedure. Only the chain columns are restored later, by UpdateRegistryIds.
            // contact_id, move_note, is_moved and the bank columns are copied unchanged.
            sqlText.Append("@new_registry_id AS registry_id, contact_id, NULL AS building_id, creditor_no, number_line, date_in, ");
            sqlText.AppendFormat("queue, part, {0}, {1}, address, address_post, requisites, account, ", noteField, nameField);
            sqlText.Append("director, @new_manproc_id AS manproc_id, NULL AS root_id, NULL AS prev_id, NULL AS next_id, move_note, is_moved, save_changed_date, ");
            sqlText.Append("creditor_bank_name, creditor_bank_bik, creditor_bank_korrschet, creditor_bank_schet, creditor_bank_branch_name, creditor_bank_licschet, ");
            sqlText.Append("creditor_bank_is_structured, creditor_bank_requisites ");
            sqlText.Append("FROM CreditorRegistry ");
            sqlText.Append("WHERE registry_id = @old_registry_id");

            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.CommandText = sqlText.ToString();
                    command.Transaction = tr;
                    // Parameters are added in placeholder order, which matters for positional
                    // providers such as OleDb.
                    DBCommandsHelper.AddParameterWithValue(command, "@new_registry_id", DbType.Guid, newRegistryId);
                    DBCommandsHelper.AddParameterWithValue(command, "@new_manproc_id", DbType.Guid, newManprocId);
                    DBCommandsHelper.AddParameterWithValue(command, "@old_registry_id", DbType.Guid, oldRegistryId);
                    // An @old_registry_id with no matching row inserts nothing, but the new id is
                    // still returned.
                    command.ExecuteNonQuery();
                }
                return newRegistryId;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при копировании записи о кредиторе реестра.", ex);
            }
        }

        /// <summary>
        /// Обновление внутренних идентификаторов записи регистра
        /// </summary>
        /// <param name="rootId">Идентификатор корневой записи</param>
        /// <param name="prevId">Идентификатор предыдущей записи</param>
        /// <param name="nextId">Идентификатор следующей записи</param>
        /// <param name="registryId">Идентификатор изменяемой записи</param>
        /// <param name="tr">Текущая транзакция</param>
        public void UpdateRegistryIds(Guid rootId, Guid? prevId, Guid? nextId, Guid registryId, IDbTransaction tr)
        {
            try
            {
                using (IDbCommand command = _conn.CreateCommand())
                {
                    command.Transaction = tr;
                    StringBuilder sqlText = new StringBuilder();
                    // root_id is always set. prev_id and next_id are appended only when they have
                    // a value, so a null argument leaves that column as it is.
                    sqlText.Append("UPDATE CreditorRegistry SET root_id = @root_id ");
                    DBCommandsHelper.AddParameterWithValue(command, "@root_id", DbType.Guid, rootId);
                    // Example: for a single-row chain both optional arguments are null, and the
                    // text is "UPDATE CreditorRegistry SET root_id = @root_id WHERE registry_id =
                    // @registry_id".
                    if (prevId.HasValue)
                    {
                        sqlText.Append(", prev_id = @prev_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@prev_id", DbType.Guid, prevId.Value);
                    }
                    if (nextId.HasValue)
                    {
                        sqlText.Append(", next_id = @next_id ");
                        DBCommandsHelper.AddParameterWithValue(command, "@next_id", DbType.Guid, nextId.Value);
                    }
                    sqlText.Append("WHERE registry_id = @registry_id");

                    // Added last to match its position at the end of the text.
                    DBCommandsHelper.AddParameterWithValue(command, "@registry_id", DbType.Guid, registryId);
                    command.CommandText = sqlText.ToString();
                    command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new ApplicationException("Произошла ошибка при редактировании цепочки кредиторов, при переводе РИ в УД.", ex);
            }
        }
    }   
}
