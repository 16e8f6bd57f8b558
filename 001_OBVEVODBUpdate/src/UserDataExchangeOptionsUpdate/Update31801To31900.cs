/*
 * Rewrites users' data-exchange settings JSON so that each holds exactly the keys of a built-in
 * default set, filling in any that are missing. FillMissingSettings reads every UserList row
 * inside the given transaction, merges the stored JSON over a fresh copy of the defaults and
 * collects each result with its user id. Only after the reader is closed does it write the results
 * back through UpdateUserSettings. Nothing here catches exceptions or ends the transaction, so
 * both are left to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using log4net;
using System.Web.Script.Serialization;

namespace OBVEVO.DBUpdate.UserDataExchangeOptionsUpdate
{
    public class Update31801To31900
    {
        private readonly ILog _logger = LogManager.GetLogger(typeof(Update31801To31900));
        private readonly JavaScriptSerializer _jsSerializer = new JavaScriptSerializer();
        /// <summary>
        /// All 16 values are JSON strings, such as "true" and "3600" in quotes. A key filled from
        /// here is therefore written back as a string, while a key taken from stored JSON keeps its
        /// stored type.
        /// </summary>
        private const string DefDataExchangeJson =
            @"{""ShouldSaveClaims"":""true"",""SkipClaimsWithoutContactData"":""true"",""SendCourtDatesToGoogleCalendar"":""false"",""DownloadEfrsbMessage"":""true"",""AddElrolorOutcomes"":""true"",""GetCourtDates"":""true"",""SaveCourtDocs"":""true"",""HaveSeenOffertsForm"":""true"",""IsUseBackground"":""false"",""IsUseBackgroundWithoutConflict"":""true"",""BackgroundWithoutConflictInterval"":""3600"",""IsUseBackgroundFull"":""true"",""BackgroundFullStartTime"":""02:00"",""BackgroundFullFinishTime"":""04:00"",""DeleteContentAfterSync"":""false"",""ContentSyncPath"":""""}";

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _logger.InfoFormat("Start update AccountTransaction verson {0}", "3.180.1 -- 3.190");
            FillMissingSettings(connection, updateTrans);
        }

        /// <summary>
        /// Заполнение недостающих настроек пользователей
        /// </summary>
        private void FillMissingSettings(IDbConnection connection, IDbTransaction trans)
        {
            List<object> list = new List<object>();
            using (IDbCommand select = connection.CreateCommand())
            {
                select.CommandText = "SELECT * FROM UserList";
                select.Transaction = trans;

                using (IDataReader rdr = select.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        // The defaults are parsed again for every row because the resulting
                        // dictionary is changed and kept in the list. One shared copy would leave
                        // every entry holding the last row's values.
                        object defDataExchange = DefDataExchangeJson;
                        var settings = (IDictionary<string, object>)_jsSerializer.DeserializeObject(defDataExchange.ToString());
                        // Stored JSON that is not an object, such as an array, makes this cast
                        // throw.
                        var dataExch = (IDictionary<string, object>)_jsSerializer.DeserializeObject(rdr["data_exchange_settings"].ToString());
                        // When the stored JSON parses to null, for example the literal null, the
                        // row is skipped and its column left unchanged.
                        if (dataExch != null)
                        {
                            foreach (var item in dataExch)
                            {
                                // Only keys that exist in the defaults are copied, so any other
                                // stored key is dropped. Example: stored
                                // {"ShouldSaveClaims":false,"Extra":1} yields ShouldSaveClaims
                                // false, no Extra, and the other 15 keys at their default strings.
                                if (settings.ContainsKey(item.Key))
                                {
                                    settings[item.Key] = item.Value;
                                }
                            }
                            // user_id travels inside the dictionary so the second loop knows which
                            // row to update. It is removed before serializing, so it never reaches
                            // the stored JSON.
                            settings.Add("user_id", rdr["user_id"]);
                            list.Add(settings);
                        }
                    }
                }
            }

            foreach (IDictionary<string, object> user in list)
            {
                object userId = user["user_id"];
                user.Remove("user_id");
                // Building the Guid from the value's string form works whether the provider
                // returned a Guid or a string.
                UpdateUserSettings(new Guid(userId.ToString()), _jsSerializer.Serialize(user), connection, trans);
            }
        }

        /// <summary>
        /// Обновление настроек обмена данных пользователя
        /// </summary>
        private void UpdateUserSettings(Guid userId, string settings, IDbConnection connection, IDbTransaction trans)
        {
            const string updateSql = @"UPDATE UserList SET data_exchange_settings = @json WHERE user_id = @user_id";

            IDbCommand update = connection.CreateCommand();
            update.CommandText = updateSql;
            update.Transaction = trans;

            DefineParameter(update, "@json", DbType.String, settings);
            DefineParameter(update, "@user_id", DbType.Guid, userId);
            update.ExecuteNonQuery();
        }

        private void DefineParameter(IDbCommand cmd, string name, DbType dbType, object value)
        {
            IDataParameter param = cmd.CreateParameter();
            param.ParameterName = name;
            param.DbType = dbType;
            param.Value = value;

            cmd.Parameters.Add(param);
        }
    }
}
