/*
 * Finds personal ItemList rows whose report_string contains "undefined", removes every occurrence
 * of that text from the column and from the top-level "report_string" key in the row's JSON, and
 * writes both back. Update first reads all matching rows into a dictionary keyed by item_id, and
 * only after the reader is closed issues one UPDATE per row. Every command runs on the caller's
 * connection and transaction, so committing or rolling back is left to the caller. Database
 * failures are rethrown as Exception with the original as InnerException.
 */
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;

namespace OBVEVO.DBUpdate.ItemList
{
    /// <summary>
    /// Обновление имущества гражданина исправляющее записи с "undefined" для отчета
    /// </summary>
    public class PersonalItemRemoveUndefined32103To32200
    {
        /// <summary>
        /// Запись в журнал
        /// </summary>
        private static ILog logger = LogManager.GetLogger(typeof(PersonalItemRemoveUndefined32103To32200));

        #region Public

        /// <summary>
        /// Обновление имущества гражданина исправляющее записи с "undefined" для отчета
        /// </summary>
        /// <param name="conn">Соединение</param>
        /// <param name="updateTrans">Транзакция</param>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            logger.Info("Начало обновления имущества гражданина исправляющее записи с \"undefined\" для отчета");

            // Selection must finish before updating, because the same rows are rewritten through
            // the same connection and transaction.
            Dictionary<Guid, ItemListRecord> itemListRecords = this.SelectPersonalItemListRecords(conn, updateTrans);
            this.UpdateItemListRecords(conn, updateTrans, itemListRecords);

            logger.Info("Завершение обновления имущества гражданина исправляющее записи с \"undefined\" для отчета");
        }

        #endregion

        #region Private

        /// <summary>
        /// Выборка записей имущества из БД
        /// </summary>
        /// <param name="conn">Соединение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <returns>Записи</returns>
        private Dictionary<Guid, ItemListRecord> SelectPersonalItemListRecords(IDbConnection conn, IDbTransaction updateTrans)
        {
            Dictionary<Guid, ItemListRecord> itemListRecords = new Dictionary<Guid, ItemListRecord>();

            StringBuilder query = new StringBuilder();
            query.Append("SELECT item_id, report_string, json FROM ItemList ");
            // Only rows with is_personal true are touched; a NULL report_string never satisfies
            // LIKE, so such rows are not selected.
            query.Append("WHERE is_personal = TRUE AND report_string LIKE @report_string");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    // The wildcards on both sides match "undefined" anywhere in the string, not
                    // only as the whole value.
                    this.AddParameter(cmd, "@report_string", "%undefined%");
                    cmd.Transaction = updateTrans;
                    cmd.CommandText = query.ToString();

                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid itemId = reader.GetGuid(0);
                            ItemListRecord record = new ItemListRecord();
                            // Safe to read without a null check, since the LIKE condition excludes
                            // NULL report_string values.
                            record.ReportString = reader.GetString(1);
                            // A NULL json column becomes an empty string here and is mapped back
                            // to DBNull when saving, so NULL stays NULL; an empty stored value is
                            // also saved as NULL.
                            record.Json = string.Empty;
                            if (!reader.IsDBNull(2))
                            {
                                record.Json = reader.GetString(2);
                            }

                            // A repeated item_id would make Add throw, which the catch below
                            // rewraps.
                            itemListRecords.Add(itemId, record);
                        }
                    }
                }
                return itemListRecords;
            }
            catch (Exception ex)
            {
                // No rollback happens here; the caller's transaction decides what is kept.
                throw new Exception("Произошла ошибка при получении записей имущества гражданина", ex);
            }
        }

        /// <summary>
        /// Сохранение записей имущества в БД
        /// </summary>
        /// <param name="conn">Соединение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <param name="itemListRecords">Записи для сохранения</param>
        private void UpdateItemListRecords(IDbConnection conn, IDbTransaction updateTrans, Dictionary<Guid, ItemListRecord> itemListRecords)
        {
            foreach (Guid itemId in itemListRecords.Keys)
            {
                ItemListRecord record = itemListRecords[itemId];
                // String.Replace is ordinal and case-sensitive and leaves surrounding spaces, e.g.
                // "Car undefined red" becomes "Car  red", while "Undefined" is left unchanged.
                record.ReportString = record.ReportString.Replace("undefined", string.Empty);
                if (!string.IsNullOrEmpty(record.Json))
                {
                    // Only top-level keys are examined; nested objects come back as JSON tokens
                    // and are serialized again unchanged in content.
                    Dictionary<string, object> dict1 = JsonConvert.DeserializeObject<Dictionary<string, object>>(record.Json);
                    if (dict1.ContainsKey("report_string"))
                    {
                        // For a string value ToString yields the text itself, which is then
                        // cleaned the same way as the column.
                        string reportStr = dict1["report_string"].ToString();
                        reportStr = reportStr.Replace("undefined", string.Empty);
                        dict1["report_string"] = reportStr;
                        // The JSON text is rewritten only when the key exists, so formatting may
                        // change; otherwise the original json string is saved as read.
                        record.Json = JsonConvert.SerializeObject(dict1);
                    }
                }
                
                // Each row is saved with its own UPDATE, even if the JSON had no report_string
                // key.
                this.UpdateItemListRecord(conn, updateTrans, itemId, record);
            }
        }

        /// <summary>
        /// Сохранение записи в БД
        /// </summary>
        /// <param name="conn">Соединение</param>
        /// <param name="updateTrans">Транзакция</param>
        /// <param name="itemId">Ид. записи</param>
        /// <param name="record">Запись</param>
        private void UpdateItemListRecord(IDbConnection conn, IDbTransaction updateTrans, Guid itemId, ItemListRecord record)
        {
            StringBuilder query = new StringBuilder();
            query.Append("UPDATE ItemList ");
            query.Append("SET report_string = @report_string, json = @json ");
            query.Append("WHERE item_id = @item_id");

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query.ToString();
                    this.AddParameter(cmd, "@report_string", record.ReportString);
                    // Empty json is written as DBNull rather than as an empty string, mirroring
                    // how NULL was read.
                    if (!string.IsNullOrEmpty(record.Json))
                    {
                        this.AddParameter(cmd, "@json", record.Json);
                    }
                    else
                    {
                        this.AddParameter(cmd, "@json", System.DBNull.Value);
                    }
                    this.AddParameter(cmd, "@item_id", itemId);
                    cmd.Transaction = updateTrans;
                    // The affected row count is not checked, so a missing item_id passes silently.
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Произошла ошибка при сохранении записей имущества гражданина", ex);
            }
        }

        /// <summary>
        /// Добавление параметра в команду
        /// </summary>
        /// <param name="cmd">Команда</param>
        /// <param name="paramName">Название параметра</param>
        /// <param name="paramValue">Значение параметра</param>
        private void AddParameter(IDbCommand cmd, string paramName, object paramValue)
        {
            // Parameters are built through the generic IDbCommand interface, so the same code
            // works with any ADO.NET provider that accepts "@name" placeholders.
            IDbDataParameter param = cmd.CreateParameter();
            param.ParameterName = paramName;
            param.Value = paramValue;
            cmd.Parameters.Add(param);
        }

        /// <summary>
        /// Строка для записи в таблицу ItemList
        /// </summary>
        class ItemListRecord
        {
            /// <summary>
            /// Строка для отчета
            /// </summary>
            public string ReportString { get; set; }

            /// <summary>
            /// JSON
            /// </summary>
            public string Json { get; set; }
        }

        #endregion
    }
}
