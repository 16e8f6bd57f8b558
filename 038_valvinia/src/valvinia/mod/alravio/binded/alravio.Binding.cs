/*
 * Exposes static entry points that each run one call on a bind_gartaro.Методы object built over a
 * database connection by the base module's InvokeRetpMethod, and most of them return the result as
 * a JSON string. The manager, debtor, account, accounting-unit and procedure lookups serialize
 * with JavaScriptSerializer. The lot-photo and date-change operations work in three steps: they
 * parse a loosely shaped JSON argument object, fill in the lot context and defaults, and then map
 * the photos to DTOs serialized with Json.NET. Argument text may arrive URL-escaped, so parsing is
 * retried once after unescaping. Calls made without a procedure id pass Guid.Empty to the method
 * object.
 */
using System;
using System.Data;
using Interop.Datamart;

using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Linq;

namespace valvinia.mod.alravio.binded
{
    /// <summary>
    /// Every wrapper here goes through the private InvokeRetpMethod overload, so its factory builds
    /// the method object each lambda receives; the casts below rely on that.
    /// </summary>
    public class Module : valvinia.mod.alravio.Module
    {
        #region Binding информации
        public static System.Action<string, string, string> m_Зарегистрировать_Exception;
        /// <summary>
        /// Overload for calls not tied to a procedure: it forwards Guid.Empty as the current
        /// procedure id.
        /// </summary>
        protected static string InvokeRetpMethod(string connection_string, Func<bind_gartaro.Tested_over_gartaro_db, string> retpFunction)
        {
            return InvokeRetpMethod(connection_string, Guid.Empty, retpFunction);
        }

        /// <summary>
        /// Gives the base module a factory that wraps each opened connection in a
        /// bind_gartaro.Методы bound to current_manproc_id.
        /// </summary>
        private static string InvokeRetpMethod(
            string connection_string,
            Guid current_manproc_id,
            Func<bind_gartaro.Tested_over_gartaro_db, string> retpFunction)
        {
            return valvinia.mod.alravio.Module.InvokeRetpMethod(
                connection_string,
                connection => new bind_gartaro.Методы(connection, current_manproc_id),
                retpFunction);
        }

        /// <summary>
        /// Looks up the manager by INN and returns the info object serialized with
        /// JavaScriptSerializer.
        /// </summary>
        public static string Получить_АУ(string connection_string, string managerInn)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                valvinia.mod.alravio.manager.info manager_info = методы_lordatec.получить_информацию_об_АУ(managerInn);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(manager_info);
            });
        }
        /// <summary>
        /// Same pattern as Получить_АУ, keyed by the debtor INN.
        /// </summary>
        public static string Получить_Должника(string connection_string, string debtorInn)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                valvinia.mod.alravio.debtor.info debtor_info = методы_lordatec.получить_информацию_о_должнике(debtorInn);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(debtor_info);
            });
        }
        /// <summary>
        /// Serializes the debtor's bank account array; an empty array gives "[]".
        /// </summary>
        public static string Получить_Счета(string connection_string, string debtorInn)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                valvinia.mod.alravio.debtor.Bank_account[] бсчета = методы_lordatec.получить_информацию_о_банковских_счетах_должника(debtorInn);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(бсчета);
            });
        }

        /// <summary>
        /// The search result is typed as object, so JavaScriptSerializer writes whatever runtime
        /// shape the method object returns.
        /// </summary>
        public static string найти_учетные_единицы(string connection_string, string debtorInn, string searchString)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                object req_response = методы_lordatec.найти_учётные_еденицы_КМ(debtorInn, searchString);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(req_response);
            });
        }

        public static string получить_учетные_единицы(string connection_string, string debtorInn, string[] amaIds)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                object req_response = методы_lordatec.получить_учётные_еденицы_КМ(debtorInn, amaIds);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(req_response);
            });
        }

        /// <summary>
        /// The callee takes the debtor INN first, the reverse of this method's parameter order.
        /// </summary>
        public static string получить_информацию_о_процедуре(string connection_string, string managerInn, string debtorInn)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                valvinia.mod.alravio.procedure.info proc_info = методы_lordatec.получить_информацию_о_процедуре(debtorInn, managerInn);
                var serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                return serializer.Serialize(proc_info);
            });
        }

        /// <summary>
        /// Returns one page of photos. The offset and limit come from the arguments, and total is
        /// the full count reported through the out parameter, so the page can hold fewer photos
        /// than total. Width and height fall back to 125 when they are not positive.
        /// </summary>
        public static string lot_photos_for_preview(string connection_string, Guid current_manproc_id, string args_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotPhotosForPreviewArgs args = DeserializePreviewArgs(args_json);
                var photos = методы_lordatec.фотографии_для_превью(args.лот, args.max_width, args.max_height, args.offset, args.limit, out int total);
                return JsonConvert.SerializeObject(new LotPhotosPageDto
                {
                    photos = photos.Select(ToLotPhotoDto).ToArray(),
                    total = total
                });
            });
        }

        /// <summary>
        /// Returns the added photos with their bytes base64-encoded.
        /// </summary>
        public static string lot_add_photos(string connection_string, Guid current_manproc_id, string args_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotContextArgs args = DeserializeLotContextArgs(args_json);
                return JsonConvert.SerializeObject(
                    методы_lordatec.добавить_фотографии(args.лот).Select(ToLotPhotoDto).ToArray());
            });
        }

        /// <summary>
        /// The attached photos are returned by name only; ToLotPhotoNameDto leaves content null.
        /// </summary>
        public static string lot_attach_km_photos(string connection_string, Guid current_manproc_id, string args_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotContextArgs args = DeserializeLotContextArgs(args_json);
                return JsonConvert.SerializeObject(
                    методы_lordatec.прикрепить_фотографии_объектов_КМ(args.лот).Select(ToLotPhotoNameDto).ToArray());
            });
        }

        /// <summary>
        /// A non-blank filenames_json replaces any filenames inside args_json, and an absent list
        /// becomes an empty array. The JSON reply is null.
        /// </summary>
        public static string lot_delete_photos(string connection_string, Guid current_manproc_id, string args_json, string filenames_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotDeletePhotosArgs args = DeserializeDeletePhotosArgs(args_json, filenames_json);
                методы_lordatec.удалить_фотографии(args.лот, args.filenames ?? new string[0]);
                return null;
            });
        }

        public static string lot_open_photos_folder(string connection_string, Guid current_manproc_id, string args_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotContextArgs args = DeserializeLotContextArgs(args_json);
                методы_lordatec.открыть_папку_фотографий(args.лот);
                return null;
            });
        }

        /// <summary>
        /// The filename inside args_json wins; the separate filename parameter is used only when
        /// the JSON has none.
        /// </summary>
        public static string lot_open_photo(string connection_string, Guid current_manproc_id, string args_json, string filename)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotOpenPhotoArgs args = DeserializeOpenPhotoArgs(args_json);
                методы_lordatec.открыть_фотографию(args.лот, args.filename ?? filename);
                return null;
            });
        }

        /// <summary>
        /// Returns the prepared photos by name without content; a single file's bytes come from
        /// lot_read_photo_for_etp.
        /// </summary>
        public static string lot_prepare_photos_for_etp(string connection_string, Guid current_manproc_id, string args_json)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotContextArgs args = DeserializeLotContextArgs(args_json);
                return JsonConvert.SerializeObject(
                    методы_lordatec.подготовить_фотографии_для_этп(args.лот).Select(ToLotPhotoNameDto).ToArray());
            });
        }

        public static string lot_read_photo_for_etp(string connection_string, Guid current_manproc_id, string args_json, string filename)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotOpenPhotoArgs args = DeserializeOpenPhotoArgs(args_json);
                var photo = методы_lordatec.получить_фотографию_для_этп(args.лот, args.filename ?? filename);
                // An empty result serializes as JSON null; otherwise only the first photo is
                // returned, with base64 content.
                return JsonConvert.SerializeObject(photo.Length == 0 ? null : ToLotPhotoDto(photo[0]));
            });
        }

        /// <summary>
        /// Returns the identifiers directly rather than as JSON. The lambda stores them in a
        /// captured local and gives null to the wrapper, so ids stays null if the lambda does not
        /// run.
        /// </summary>
        public static valvinia.mod.alravio.bind_ama.ИдентификаторыПроцедуры найти_процедуру_по_инн(
            string connection_string,
            string managerInn,
            string debtorInn)
        {
            valvinia.mod.alravio.bind_ama.ИдентификаторыПроцедуры ids = null;
            InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                // The cast assumes the factory always builds bind_gartaro.Методы, which holds for the
                // factory in this class.
                ids = ((valvinia.mod.alravio.bind_gartaro.Методы)методы_lordatec).найти_процедуру_по_инн(managerInn, debtorInn);
                return null;
            });
            return ids;
        }

        /// <summary>
        /// Returns the fixed success literal whenever the document call completes without throwing.
        /// </summary>
        public static string сгенерировать_документ(string connection_string, Guid userId, string documentInfoJson)
        {
            return InvokeRetpMethod(connection_string, методы_lordatec =>
            {
                ((valvinia.mod.alravio.bind_gartaro.Методы)методы_lordatec).сгенерировать_документ_торгов(documentInfoJson, userId);
                return "{\"ok\":true}";
            });
        }
        #endregion

        /// <summary>
        /// Returns the photos produced by the date-change notice in the same page shape as the
        /// preview; here total equals the array length, because there is no paging.
        /// </summary>
        public static string lot_notify_date_change(string connection_string, Guid current_manproc_id, string args_json, string old_date, string new_date)
        {
            return InvokeRetpMethod(connection_string, current_manproc_id, методы_lordatec =>
            {
                LotNotifyDateChangeArgs args = DeserializeNotifyDateChangeArgs(args_json, old_date, new_date);
                var photos = методы_lordatec.сообщить_LORDATEC_о_изменении_даты(args.лот, args.old_date, args.new_date);
                return JsonConvert.SerializeObject(new LotPhotosPageDto
                {
                    photos = photos.Select(ToLotPhotoDto).ToArray(),
                    total = photos.Length
                });
            });
        }

        /// <summary>
        /// Offset and limit are left as sent, which is 0 when they are absent. Only the size bounds
        /// get defaults, for example max_width -5 becomes 125.
        /// </summary>
        private static LotPhotosForPreviewArgs DeserializePreviewArgs(string args_json)
        {
            var jo = ParseArgsJson(args_json);

            // Json.NET binds лот through its JsonProperty key; when that key is missing,
            // ExtractLot tries the other spellings and the top-level fields.
            var args = jo.ToObject<LotPhotosForPreviewArgs>() ?? new LotPhotosForPreviewArgs();
            args.лот = ExtractLot(jo, args.лот);
            if (args.лот == null)
                throw new ArgumentException("Не передан контекст лота.");

            if (args.max_width <= 0) args.max_width = 125;
            if (args.max_height <= 0) args.max_height = 125;
            return args;
        }

        /// <summary>
        /// Shared path for operations that need only the lot context; a missing lot raises
        /// ArgumentException.
        /// </summary>
        private static LotContextArgs DeserializeLotContextArgs(string args_json)
        {
            var jo = ParseArgsJson(args_json);

            var args = jo.ToObject<LotContextArgs>() ?? new LotContextArgs();
            args.лот = ExtractLot(jo, args.лот);
            if (args.лот == null)
                throw new ArgumentException("Не передан контекст лота.");
            return args;
        }

        private static LotDeletePhotosArgs DeserializeDeletePhotosArgs(string args_json, string filenames_json = null)
        {
            var jo = ParseArgsJson(args_json);

            var args = jo.ToObject<LotDeletePhotosArgs>() ?? new LotDeletePhotosArgs();
            args.лот = ExtractLot(jo, args.лот);
            if (args.лот == null)
                throw new ArgumentException("Не передан контекст лота.");
            // The separate filenames_json argument takes priority over filenames bound from
            // args_json.
            args.filenames = ParseStringArray(filenames_json, args.filenames);
            return args;
        }

        /// <summary>
        /// Blank input returns the fallback, or an empty array. Otherwise the text is parsed as a
        /// JSON string array, and if that throws it is retried once after URL-unescaping; for
        /// example %5B%22a.jpg%22%5D becomes ["a.jpg"]. A JSON null gives an empty array, and a
        /// second failure propagates.
        /// </summary>
        private static string[] ParseStringArray(string raw_json, string[] fallback)
        {
            if (string.IsNullOrWhiteSpace(raw_json))
                return fallback ?? new string[0];

            string json = raw_json;
            try
            {
                return JsonConvert.DeserializeObject<string[]>(json) ?? new string[0];
            }
            catch (JsonException)
            {
                json = Uri.UnescapeDataString(raw_json);
                return JsonConvert.DeserializeObject<string[]>(json) ?? new string[0];
            }
        }

        private static LotOpenPhotoArgs DeserializeOpenPhotoArgs(string args_json)
        {
            var jo = ParseArgsJson(args_json);

            var args = jo.ToObject<LotOpenPhotoArgs>() ?? new LotOpenPhotoArgs();
            args.лот = ExtractLot(jo, args.лот);
            if (args.лот == null)
                throw new ArgumentException("Не передан контекст лота.");
            return args;
        }

        /// <summary>
        /// Resolves each date in priority order: the bound property, then the alternative key
        /// spellings in the JSON, then the separate parameter. For the new date the last fallback
        /// is the lot's дата_торгов. Only the new date is required, so old_date may stay null. For
        /// example, if both newDate in the JSON and the new_date parameter are set, the JSON value
        /// wins.
        /// </summary>
        private static LotNotifyDateChangeArgs DeserializeNotifyDateChangeArgs(string args_json, string old_date = null, string new_date = null)
        {
            var jo = ParseArgsJson(args_json);

            var args = jo.ToObject<LotNotifyDateChangeArgs>() ?? new LotNotifyDateChangeArgs();
            args.лот = ExtractLot(jo, args.лот);
            if (args.лот == null)
                throw new ArgumentException("Не передан контекст лота.");
            if (string.IsNullOrWhiteSpace(args.old_date))
                args.old_date = FirstJsonString(jo, "old_date", "oldDate", "OldDate");
            if (string.IsNullOrWhiteSpace(args.new_date))
                args.new_date = FirstJsonString(jo, "new_date", "newDate", "NewDate");
            if (string.IsNullOrWhiteSpace(args.old_date) && !string.IsNullOrWhiteSpace(old_date))
                args.old_date = old_date;
            if (string.IsNullOrWhiteSpace(args.new_date) && !string.IsNullOrWhiteSpace(new_date))
                args.new_date = new_date;
            if (string.IsNullOrWhiteSpace(args.new_date) && !string.IsNullOrWhiteSpace(args.лот.дата_торгов))
                args.new_date = args.лот.дата_торгов;
            if (string.IsNullOrWhiteSpace(args.new_date))
                throw new ArgumentException("Не передана новая дата проведения торгов.");
            return args;
        }

        /// <summary>
        /// Rejects blank input, then parses a JSON object. On a Json.NET reader error the text is
        /// URL-unescaped and parsed once more, and a second error propagates to the caller.
        /// </summary>
        private static JObject ParseArgsJson(string args_json)
        {
            if (string.IsNullOrWhiteSpace(args_json))
                throw new ArgumentException("Не переданы аргументы запроса.");

            string json = args_json;
            try
            {
                return JObject.Parse(json);
            }
            catch (JsonReaderException)
            {
                json = Uri.UnescapeDataString(args_json);
                return JObject.Parse(json);
            }
        }

        /// <summary>
        /// Returns the value of the first key that is present, non-null and non-blank. Strings are
        /// taken as they are and other token types go through ToString, so the number 5 gives "5".
        /// </summary>
        private static string FirstJsonString(JObject jo, params string[] keys)
        {
            if (jo == null || keys == null)
                return null;

            foreach (string key in keys)
            {
                var token = jo[key];
                if (token != null && token.Type != JTokenType.Null)
                {
                    string value = token.Type == JTokenType.String ? (string)token : token.ToString();
                    if (!string.IsNullOrWhiteSpace(value))
                        return value;
                }
            }
            return null;
        }

        /// <summary>
        /// Looks for the lot in this order: the already bound лот, then a nested object under лот,
        /// lot or Lot, then the whole argument object if any lot field sits at the top level.
        /// Otherwise it returns null, which every caller here turns into ArgumentException.
        /// </summary>
        private static valvinia.mod.alravio.lot.Контекст ExtractLot(JObject jo, valvinia.mod.alravio.lot.Контекст parsedLot)
        {
            if (parsedLot != null)
                return parsedLot;

            foreach (string key in new[] { "лот", "lot", "Lot" })
            {
                var token = jo[key];
                // A key whose value is not an object, such as a string, is skipped and the next
                // spelling is tried.
                if (token != null && token.Type == JTokenType.Object)
                    return token.ToObject<valvinia.mod.alravio.lot.Контекст>();
            }

            // Flat form: the argument object itself is read as the lot when it carries any of
            // these fields.
            if (jo["дата_торгов"] != null || jo["id_Trading"] != null || jo["номер_лота"] != null || jo["процедура"] != null)
                return jo.ToObject<valvinia.mod.alravio.lot.Контекст>();

            return null;
        }

        /// <summary>
        /// Copies the name and base64-encodes the bytes; null content stays null and an empty array
        /// gives an empty string.
        /// </summary>
        private static LotPhotoDto ToLotPhotoDto(valvinia.mod.alravio.lot.Фотография photo)
        {
            return new LotPhotoDto
            {
                fileName = photo.filename,
                content = photo.content == null ? null : Convert.ToBase64String(photo.content)
            };
        }

        private static LotPhotoDto ToLotPhotoNameDto(valvinia.mod.alravio.lot.Фотография photo)
        {
            return new LotPhotoDto
            {
                fileName = photo.filename,
                content = null
            };
        }

        /// <summary>
        /// Base for all lot argument types. JsonProperty pins the Cyrillic key, and the fields
        /// added by the derived classes bind by Json.NET's default name matching.
        /// </summary>
        private class LotContextArgs
        {
            [JsonProperty("лот")]
            public valvinia.mod.alravio.lot.Контекст лот { get; set; }
        }

        /// <summary>
        /// Absent integers bind as 0; only the size bounds get replacement values afterwards.
        /// </summary>
        private class LotPhotosForPreviewArgs : LotContextArgs
        {
            public int max_width { get; set; }
            public int max_height { get; set; }
            public int offset { get; set; }
            public int limit { get; set; }
        }

        private class LotDeletePhotosArgs : LotContextArgs
        {
            public string[] filenames { get; set; }
        }

        private class LotOpenPhotoArgs : LotContextArgs
        {
            public string filename { get; set; }
        }

        private class LotNotifyDateChangeArgs : LotContextArgs
        {
            public string old_date { get; set; }
            public string new_date { get; set; }
        }

        /// <summary>
        /// Reply item: content is base64 text, or null for name-only replies.
        /// </summary>
        private class LotPhotoDto
        {
            public string fileName { get; set; }
            public string content { get; set; }
        }

        /// <summary>
        /// Page reply: total may exceed photos.Length when paging is used.
        /// </summary>
        private class LotPhotosPageDto
        {
            public LotPhotoDto[] photos { get; set; }
            public int total { get; set; }
        }
    }
}
