/*
 * Sets SendKmForBidding to true in the stored data-exchange settings JSON of each UserList row
 * whose settings are not null, inside a transaction the caller supplies. Update first loads every
 * such row into a dictionary through GetUsersSettings. Then, for each user, it deserializes the
 * JSON into the nested DataExchangeOptions, sets the flag, serializes it again and writes it back
 * through SaveUserSettings. The connection and transaction are kept in fields and attached to
 * every command, and the class never commits or rolls back. Each method rethrows failures wrapped
 * in an Exception that carries a Russian message and keeps the original as inner exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using log4net;
using Newtonsoft.Json;

namespace OBVEVO.DBUpdate.UserDataExchangeOptionsUpdate
{
    public class DataExchangeTo32300
    {
        private static ILog _logger = LogManager.GetLogger(typeof(DataExchangeTo32300));

        /// <summary>
        /// Both come from the caller and are used by every command created here, so the transaction
        /// must belong to this connection.
        /// </summary>
        private IDbConnection connection;
        private IDbTransaction transaction;

        /// <summary>
        /// Newtonsoft maps the settings JSON onto this type. Stored keys that match none of its 17
        /// properties are ignored on reading, so the rewritten JSON holds exactly these properties
        /// and loses any others.
        /// </summary>
        private class DataExchangeOptions
        {
            private const string ДефНачВремяВосстановление = "02:00";
            private const string ДефКонВремяВосстановление = "04:00";

            public bool ShouldSaveClaims { get; set; }
            public bool SkipClaimsWithoutContactData { get; set; }
            public bool SendCourtDatesToGoogleCalendar { get; set; }
            public bool DownloadEfrsbMessage { get; set; }
            public bool AddElrolorOutcomes { get; set; }
            public bool GetCourtDates { get; set; }
            public bool SaveCourtDocs { get; set; }
            public bool HaveSeenOffertsForm { get; set; }
            public bool IsUseBackground { get; set; }
            public bool IsUseBackgroundWithoutConflict { get; set; }
            public int BackgroundWithoutConflictInterval { get; set; }
            public bool IsUseBackgroundFull { get; set; }
            public string BackgroundFullStartTime { get; set; }
            public string BackgroundFullFinishTime { get; set; }
            public bool DeleteContentAfterSync { get; set; }
            public string ContentSyncPath { get; set; }
            public bool SendKmForBidding { get; set; }

            /// <summary>
            /// Newtonsoft runs this constructor before filling properties, so a property absent
            /// from the stored JSON keeps the value set here, and the whole set is used when the
            /// JSON deserializes to null.
            /// </summary>
            public DataExchangeOptions()
            {
                SkipClaimsWithoutContactData = true;
                ShouldSaveClaims = true;
                DownloadEfrsbMessage = true;
                AddElrolorOutcomes = true;
                SendCourtDatesToGoogleCalendar = true;
                GetCourtDates = true;
                SaveCourtDocs = true;
                HaveSeenOffertsForm = false;
                IsUseBackground = false;
                IsUseBackgroundWithoutConflict = true;
                BackgroundWithoutConflictInterval = 3600;
                IsUseBackgroundFull = true;
                BackgroundFullStartTime = ДефНачВремяВосстановление;
                BackgroundFullFinishTime = ДефКонВремяВосстановление;
                DeleteContentAfterSync = false;
                ContentSyncPath = String.Empty;
                SendKmForBidding = true;
            }
        }

        /// <param name="conn">IDbConnection</param>
        /// <param name="updateTrans">IDbTransaction</param>
        public DataExchangeTo32300(IDbConnection conn, IDbTransaction updateTrans)
        {
            connection = conn;
            transaction = updateTrans;
        }

        public void Update()
        {
            try
            {
                // The second argument is only a version label written into the log.
                _logger.InfoFormat("Начало обновления пользовательских настроек обмена данных {0}", "3.220.2 -- 3.230");
                // Получение пользовательских настроек
                Dictionary<Guid, string> usersSettings = GetUsersSettings();

                // All rows are read and the reader is closed before any UPDATE runs, so no command
                // executes on the connection while a reader is open. Iterating Keys is fine
                // because the loop never adds or removes entries.
                foreach (Guid userId in usersSettings.Keys)
                {
                    string settings = usersSettings[userId];
                    // Конвертация настроек в объект
                    DataExchangeOptions userSetting = JsonConvert.DeserializeObject<DataExchangeOptions>(settings);
                    // Newtonsoft returns null for JSON such as the literal null, and that user
                    // then gets the constructor defaults. Example: stored
                    // {"ShouldSaveClaims":false} gives ShouldSaveClaims false and the other 16
                    // properties at their defaults.
                    if (userSetting == null)
                    {
                        userSetting = new DataExchangeOptions();
                    }

                    // Обновление сериализованных данных
                    userSetting.SendKmForBidding = true;
                    // The flag has already been forced to true whatever its stored value was, and
                    // serializing again writes all 17 properties, adding SendKmForBidding to JSON
                    // that lacked it.
                    settings = JsonConvert.SerializeObject(userSetting);

                    // Сохранение настроек обратно в БД
                    SaveUserSettings(userId, settings);
                }
                _logger.InfoFormat("Окончание обновления пользовательских настроек обмена данных {0}", "3.220.2 -- 3.230");
            }
            catch (Exception e)
            {
                // Malformed JSON, a failed read or a failed save ends the loop here. Rows already
                // saved stay changed within the transaction, so whether they persist depends on
                // what the caller does next.
                throw new Exception("Произошла ошибка при обновлении настроек обмена данных.", e);
            }
        }

        /// <summary>
        /// Получить пользовательские настройки обмена данных
        /// </summary>
        /// <returns>Словарь id пользователя - сериализованные настройки</returns>
        private Dictionary<Guid, string> GetUsersSettings()
        {
            Dictionary<Guid, string> res = new Dictionary<Guid, string>();

            StringBuilder sql = new StringBuilder();
            // Filtering out NULL settings guarantees that column 1 can be read with GetString
            // below.
            sql.Append("SELECT user_id, data_exchange_settings FROM UserList ");
            sql.Append("WHERE data_exchange_settings IS NOT NULL");

            try
            {
                using (IDbCommand select = connection.CreateCommand())
                {
                    select.CommandText = sql.ToString();
                    // Enlisting the command runs the read inside the caller's transaction, so it
                    // also sees changes made earlier in that transaction.
                    select.Transaction = transaction;

                    using (IDataReader rdr = select.ExecuteReader())
                    {
                        while (rdr.Read())
                        {
                            KeyValuePair<Guid, string> pair = DataRecordToDataExchangeConfig(rdr);
                            // Dictionary.Add throws on a repeated user_id, and the catch below
                            // wraps that exception.
                            res.Add(pair.Key, pair.Value);
                        }
                    }
                }
                return res;
            }
            catch (Exception e)
            {
                throw new Exception("Произошла ошибка при получении пользовательских настроек обмена данных.", e);
            }
        }

        /// <summary>
        /// Сохранить пользовательские настройки обмена данных
        /// </summary>
        /// <param name="userId">id пользователя</param>
        /// <param name="settings">Сериализованные настройки обмена данных</param>
        private void SaveUserSettings(Guid userId, string settings)
        {
            StringBuilder sql = new StringBuilder();
            sql.Append("UPDATE UserList SET data_exchange_settings=@data_exchange_settings ");
            sql.Append("WHERE user_id = @user_id");

            try
            {
                using (IDbCommand update = connection.CreateCommand())
                {
                    update.CommandText = sql.ToString();
                    update.Transaction = transaction;

                    // Passing the JSON as a parameter means quotes inside it need no escaping in
                    // the SQL text.
                    DefineParameter(update, "@data_exchange_settings", DbType.String, settings);
                    DefineParameter(update, "@user_id", DbType.Guid, userId);
                    // The affected-row count is not checked, so an id that matches no row changes
                    // nothing and raises no error.
                    update.ExecuteNonQuery();
                }
            }
            catch (Exception e)
            {
                throw new Exception("Произошла ошибка при сохранении пользовательских настроек обмена данных.", e);
            }
        }

        /// <summary>
        /// Считывает данные выборки
        /// </summary>
        /// <param name="reader">reader из БД</param>
        /// <returns>KeyValuePair(user_id, data_exchange_config)</returns>
        private KeyValuePair<Guid, string> DataRecordToDataExchangeConfig(IDataRecord reader)
        {
            // Column positions follow the SELECT list: 0 is user_id and 1 is
            // data_exchange_settings.
            Guid user = reader.GetGuid(0);
            string сonfig = reader.GetString(1);
            return new KeyValuePair<Guid, string>(user, сonfig);
        }

        private void DefineParameter(IDbCommand cmd, string name, DbType dbType, object value)
        {
            // Letting the command create the parameter gives the provider's own parameter type.
            // The name must match the @-prefixed placeholder in the SQL text.
            IDbDataParameter param = cmd.CreateParameter();

            param.ParameterName = name;
            param.DbType = dbType;
            param.Value = value;

            cmd.Parameters.Add(param);
        }
    }
}
