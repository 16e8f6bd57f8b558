/*
 * Reads and writes rows of PacketRequestSettings, each holding a request type and a number of
 * calendar days, over a supplied IDbConnection. Every method creates and disposes its own command;
 * nothing here opens or closes the connection. CreateOrUpdate first queries by request type and
 * then runs either UPDATE or INSERT. All reads map rows through ReadAsRequestSetting, matching
 * columns by name.
 */
using System;
using System.Data;
using GARTARO.DBHelpers;
using GARTARO.PacketRequest.Data.Interfaces;
using log4net;
using OBVEVO.Domain.PacketRequest;

using System.Collections.Generic;

namespace GARTARO.PacketRequest.Data
{
    public class RequestSettingsDAO : IRequestSettingsDAO<RequestSetting>
    {
        private readonly IDbConnection _conn;
        private readonly ILog _log = LogManager.GetLogger(typeof(RequestSettingsDAO));

        public RequestSettingsDAO(IDbConnection conn)
        {
            _conn = conn;
        }

        /// <summary>
        /// Returns every row, or an empty list when the table has none.
        /// </summary>
        public List<RequestSetting> GetAll()
        {
            var list = new List<RequestSetting>();

            var strSql = @"SELECT * FROM PacketRequestSettings";

            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = strSql;
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var setting = ReadAsRequestSetting(reader);
                        list.Add(setting);
                    }
                }
            }

            return list;
        }

        /// <summary>
        /// If several rows share the type, the last one read is returned; the result is null when
        /// none match.
        /// </summary>
        public RequestSetting GetByRequestType(short requestTypeId)
        {
            RequestSetting setting = null;
            var strSql = @"SELECT * FROM PacketRequestSettings WHERE request_type = @request_type";

            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = strSql;
                cmd.AddParameterWithValue("@request_type", DbType.Int16, requestTypeId);

                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        setting = ReadAsRequestSetting(reader);
                    }
                }
            }

            return setting;
        }

        /// <summary>
        /// The existence check and the write run as two separate commands.
        /// </summary>
        public void CreateOrUpdate(RequestSetting setting)
        {
            if (IsSettingExist(setting.RequestType))
                Update(setting);
            else
                Create(setting);
        }

        /// <summary>
        /// ReadAsRequestSetting never returns null, so any matching row makes this true.
        /// </summary>
        bool IsSettingExist(RequestTypeEnum requestType)
        {
            bool exist = false;

            var strSql = @"SELECT * FROM PacketRequestSettings WHERE request_type = @request_type";
            // The enum is cast to short so that it matches the Int16 parameter type.
            var requestTypeParam = (short)requestType;

            using (var cmd = _conn.CreateCommand())
            {
                cmd.CommandText = strSql;
                cmd.AddParameterWithValue("@request_type", DbType.Int16, requestTypeParam);
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var setting = ReadAsRequestSetting(reader);
                        exist = setting != null;
                    }
                }
            }

            return exist;
        }

        void Create(RequestSetting setting)
        {
            string strSql =
                "INSERT INTO PacketRequestSettings(request_type, calendar_days) VALUES (@request_type, @calendar_days)";

            using (var cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = strSql;

                    var requestType = (short)setting.RequestType;
                    cmd.AddParameterWithValue("@request_type", DbType.Int16, requestType);
                    cmd.AddParameterWithValue("@calendar_days", DbType.Int16, setting.CalendarDays);

                    cmd.ExecuteNonQuery();
                }
                catch (Exception exc)
                {
                    // The error is logged with the setting's DocumentName, and throw; then
                    // rethrows the original exception with its stack trace intact.
                    _log.Error("Произошла ошибка при создании настройки запроса " + setting.DocumentName, exc);
                    throw;
                }
            }
        }

        void Update(RequestSetting setting)
        {
            // Only calendar_days changes; request_type is the key that picks the row to update.
            string strSql = "UPDATE PacketRequestSettings SET calendar_days = @calendar_days WHERE request_type = @request_type";

            using (var cmd = _conn.CreateCommand())
            {
                try
                {
                    cmd.CommandText = strSql;

                    cmd.AddParameterWithValue("@calendar_days", DbType.Int16, setting.CalendarDays);
                    cmd.AddParameterWithValue("@request_type", DbType.Int16, (int)setting.RequestType);

                    cmd.ExecuteNonQuery();
                }
                catch (Exception exc)
                {
                    _log.Error("Произошла ошибка при обновлении настройки запроса " + setting.DocumentName, exc);
                    throw;
                }
            }
        }

        /// <summary>
        /// Reads only the current row. NULL columns are skipped and keep the RequestSetting
        /// defaults, and unknown columns are ignored.
        /// </summary>
        RequestSetting ReadAsRequestSetting(IDataReader reader)
        {
            var requestSetting = new RequestSetting();

            for (var i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    switch (reader.GetName(i))
                    {
                        case "setting_id":
                            requestSetting.SettingId = reader.GetInt32(i);
                            break;
                        case "request_type":
                            // The stored short is cast straight to RequestTypeEnum, with no check
                            // that the value is one of its members.
                            requestSetting.RequestType = (RequestTypeEnum)reader.GetInt16(i);
                            break;
                        case "calendar_days":
                            requestSetting.CalendarDays = reader.GetInt16(i);
                            break;
                        default:
                            break;
                    }
                }
            }

            return requestSetting;
        }
    }
}
