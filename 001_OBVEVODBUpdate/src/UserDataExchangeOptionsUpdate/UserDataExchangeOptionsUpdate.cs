/*
 * Moves four per-user boolean data-exchange flags from separate UserList columns into one JSON
 * column, data_exchange_settings, and then drops the old columns. Update first reads every user
 * into a map from user_id to JSON built with UserDataExchangeSettings and
 * DataExchangeSettingsSerializer. It then writes each JSON back with a parameterized UPDATE and
 * finally runs four ALTER TABLE … DROP COLUMN statements, all in the caller's transaction. After
 * the drops the old columns are gone, so a later run fails while reading them.
 */
#region Usings

using System;
using System.Collections.Generic;
using System.Data;
using OBVEVO.Common;
using OBVEVO.Data;
using GARTARO.Domain;
using OBVEVO.Model.DataExchange;

#endregion

namespace OBVEVO.DBUpdate.UserDataExchangeOptionsUpdate
{
    //Обновление пользовательских настроек обмена данных для 2.20

    // 1. Переводим настройки обмена данных в json
    // 2. Удаляем старые поля пользовательских настроек

    public class UserDataExchangeOptionsUpdate
    {
        #region Functions

        public void Update(IDbConnection conn, IDbTransaction tr)
        {
            IDataReader dr = null;
            try
            {
                #region Копируем данные

                // 1. Формируем json-объекты для обновления пользовательских настроек обмена данных
                Dictionary<Guid, string> dataExchangeOptions = UpdateUserSettingsData(conn, tr);

                // 2. Обновляем данные в таблице пользовательских настроек
                foreach (Guid userId in dataExchangeOptions.Keys)
                    UpdateUserDataExchangeOptions(conn, tr, userId, dataExchangeOptions[userId]);

                #endregion

                #region Удаление старых полей пользовательских настроек

                // The drops must come after the copy, because the copy reads these columns;
                // running them earlier would lose the flag values.
                RemoveOldColumns(conn, tr);

                #endregion
            }
            catch (Exception ex)
            {
                if (dr != null && !dr.IsClosed) dr.Close();
                // The drop methods have no catch of their own, so their errors are wrapped only
                // here, with the same message as copy failures.
                throw new BOException("Ошибка при обновлении настроек обмена данными", ex);
            }
        }
        private Dictionary<Guid, string> UpdateUserSettingsData(IDbConnection conn, IDbTransaction tr)
        {
            IDataReader dr = null;
            Dictionary<Guid, string> result = new Dictionary<Guid, string>();

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    // SELECT * is read by column name below, so the order of columns does not
                    // matter.
                    cmd.CommandText = "SELECT * FROM UserList";
                    cmd.Transaction = tr;

                    using (dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            //Создаем новый объект пользовательских настроек обмена данных
                            UserDataExchangeSettings dataExchangeSettings = new UserDataExchangeSettings();
                            //Записываем данные из старых полей
                            dataExchangeSettings.DownloadEfrsbMessage = (bool)dr["download_efrsb_messages"];
                            // These casts throw on DBNull, so a user with a null flag in any of
                            // the four columns aborts the whole migration.
                            dataExchangeSettings.SendCourtDatesToGoogleCalendar = (bool)dr["send_court_dates_to_google_calendar"];
                            dataExchangeSettings.ShouldSaveClaims = (bool)dr["should_save_claims"];
                            dataExchangeSettings.SkipClaimsWithoutContactData = (bool)dr["skip_claims_without_contact_data"];
                            //По умолчанию заполняем остальные поля
                            dataExchangeSettings.GetCourtDates = true;
                            // No old column holds these two settings, so every user gets true for
                            // both.
                            dataExchangeSettings.SaveCourtDocs = true;
                            //Получаем json-объект
                            Guid userId = (Guid)dr["user_id"];
                            string json = DataExchangeSettingsSerializer.SerializeSettings(dataExchangeSettings);
                            // Dictionary.Add throws on a repeated user_id, which would be wrapped
                            // in the BOException below.
                            result.Add(userId, json);
                        }
                        dr.Close();
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                if (dr != null && !dr.IsClosed) dr.Close();
                throw new BOException("Произошла ошибка при получении пользовательских настроек обмена данных", ex);
            }
        }
        /// <summary>
        /// One UPDATE per user, matched by user_id; a user_id with no row changes nothing and
        /// raises no error.
        /// </summary>
        private void UpdateUserDataExchangeOptions(IDbConnection conn, IDbTransaction trans, Guid userId, string dataExchangeSettingsJson)
        {
            string query = "UPDATE UserList SET data_exchange_settings = @data_exchange_settings WHERE user_id=@user_id";

            try
            {
                using (IDbCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = query;
                    cmd.Transaction = trans;
                    cmd.AddWithValue("@data_exchange_settings", dataExchangeSettingsJson);
                    cmd.AddWithValue("@user_id", userId);
                    cmd.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Произошла ошибка при обновлении пользовательских настроек обмена данных", ex);
            }
        }
        private void RemoveOldColumns(IDbConnection conn, IDbTransaction trans)
        {
            // Each column is dropped by its own ALTER TABLE statement, run one after another in
            // the same transaction.
            DropShouldSaveClaimsColumn(conn, trans);
            DropSendCourtDatesToGoogleCalendarColumn(conn, trans);
            DropSkipClaimsWithoutContactDataColumn(conn, trans);
            DropDownloadEfrsbMessagesColumn(conn, trans);
        }
        /// <summary>
        /// There is no IF EXISTS, so this and the other drops fail if the column is already gone.
        /// </summary>
        private void DropShouldSaveClaimsColumn(IDbConnection conn, IDbTransaction trans)
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN should_save_claims;";
                cmd.Transaction = trans;
                cmd.ExecuteNonQuery();
            }
        }
        private void DropSendCourtDatesToGoogleCalendarColumn(IDbConnection conn, IDbTransaction trans)
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN send_court_dates_to_google_calendar;";
                cmd.Transaction = trans;
                cmd.ExecuteNonQuery();
            }
        }
        private void DropSkipClaimsWithoutContactDataColumn(IDbConnection conn, IDbTransaction trans)
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN skip_claims_without_contact_data;";
                cmd.Transaction = trans;
                cmd.ExecuteNonQuery();
            }
        }
        private void DropDownloadEfrsbMessagesColumn(IDbConnection conn, IDbTransaction trans)
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = "ALTER TABLE UserList DROP COLUMN download_efrsb_messages;";
                cmd.Transaction = trans;
                cmd.ExecuteNonQuery();
            }
        }

        #endregion
    }
}
