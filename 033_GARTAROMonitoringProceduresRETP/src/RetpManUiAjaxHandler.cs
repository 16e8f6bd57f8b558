/*
 * Routes AJAX requests whose URL starts with "ama-retp?" to Module calls chosen by the action
 * query parameter. A "mock-ama?" URL is rewritten to that prefix first. Each result is wrapped as
 * an AjaxHandleResult: status 200 with the JSON body, or 400 with a {"message":...} body. URLs
 * with any other prefix come back NotHandled, so the caller answers them itself. Some actions run
 * their Module call through InvokeOnUi, which marshals onto the Ui control's thread once Ui is
 * set. Any exception raised while handling is logged and returned as a 400 error.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using System.Windows.Forms;
using log4net;

namespace GARTARO.MonitoringProcedures.RETP
{
    /// <summary>
    /// The connection string, user id and bridge are fixed at construction; Ui is the only mutable
    /// state and may be set later.
    /// </summary>
    class RetpManUiAjaxHandler
    {
        static ILog _log = LogManager.GetLogger(typeof(RetpManUiAjaxHandler));

        private readonly string _connectionString;
        private readonly Guid _userId;
        private readonly IRetpManUiBridge _bridge;

        /// <summary>
        /// InvokeOnUi marshals to this control's thread. While it is null or has no handle yet,
        /// UI-bound calls run on the caller's thread.
        /// </summary>
        public Control Ui { get; set; }

        public RetpManUiAjaxHandler(string connectionString, Guid userId, IRetpManUiBridge bridge)
        {
            _connectionString = connectionString;
            _userId = userId;
            _bridge = bridge;
        }

        /// <summary>
        /// Returns NotHandled only for an empty URL or one without the ama-retp prefix. Every other
        /// request is Handled, with 400 when the action is unknown, when the method or a required
        /// parameter does not fit, or when an exception is thrown. For example,
        /// "ama-retp?action=debtor.info&amp;inn=123" with GET gives 200 and the Module's JSON,
        /// while the same URL with POST falls through to the final error.
        /// </summary>
        public AjaxHandleResult Handle(string httpMethod, string url, string postData)
        {
            if (string.IsNullOrEmpty(url))
                return AjaxHandleResult.NotHandled;

            string amaUrl = url;
            // The prefix is swapped and the query kept, so "mock-ama?action=x" is handled exactly
            // like "ama-retp?action=x".
            if (amaUrl.StartsWith("mock-ama?", StringComparison.OrdinalIgnoreCase))
            {
                amaUrl = "ama-retp?" + amaUrl.Substring("mock-ama?".Length);
            }

            if (!amaUrl.StartsWith("ama-retp?", StringComparison.OrdinalIgnoreCase))
                return AjaxHandleResult.NotHandled;

            var urlParams = new WebView2Adapter.UrlGetParamsCollection(amaUrl);
            // A missing action becomes the empty string, which matches no case and ends in the 400
            // error below.
            string action = urlParams.UrlParams.ContainsKey("action") ? urlParams.UrlParams["action"] : string.Empty;
            var p = urlParams.UrlParams;

            // Each case either returns or breaks; a break means the method or the parameters did
            // not fit, and leads to the final error.
            try
            {
                switch (action)
                {
                    case "manager.info":
                        if (httpMethod == "GET" && p.ContainsKey("inn"))
                        {
                            string json = valvinia.mod.alravio.binded.Module.Получить_АУ(_connectionString, p["inn"]);
                            return Success(json);
                        }
                        break;

                    case "debtor.info":
                        if (httpMethod == "GET" && p.ContainsKey("inn"))
                        {
                            string json = valvinia.mod.alravio.binded.Module.Получить_Должника(_connectionString, p["inn"]);
                            return Success(json);
                        }
                        break;

                    case "debtor.bank-accounts":
                        if (httpMethod == "GET" && p.ContainsKey("inn"))
                        {
                            string json = valvinia.mod.alravio.binded.Module.Получить_Счета(_connectionString, p["inn"]);
                            return Success(json);
                        }
                        break;

                    case "procedure.info":
                        if (httpMethod == "GET" && p.ContainsKey("debtor") && p.ContainsKey("manager"))
                        {
                            string json = valvinia.mod.alravio.binded.Module.получить_информацию_о_процедуре(_connectionString, p["manager"], p["debtor"]);
                            return Success(json);
                        }
                        break;

                    case "debtor.find-bankrupt-objects":
                        if (httpMethod == "GET"
                            && p.ContainsKey("inn")
                            && p.ContainsKey("search_string"))
                        {
                            string json = valvinia.mod.alravio.binded.Module.найти_учетные_единицы(
                                _connectionString,
                                p["inn"],
                                p["search_string"]);
                            return Success(json);
                        }
                        break;

                    // Both action names share one call. ama_ids is optional and becomes an empty
                    // array when absent.
                    case "debtor.bankrupt-objects":
                    case "debtor.get-bankrupt-objects":
                        if (httpMethod == "GET" && p.ContainsKey("inn"))
                        {
                            string[] amaIds = ParseAmaIds(p);
                            string json = valvinia.mod.alravio.binded.Module.получить_учетные_единицы(_connectionString, p["inn"], amaIds);
                            return Success(json);
                        }
                        break;

                    case "document.save":
                        if (httpMethod == "POST")
                        {
                            // The body may arrive as a JSON string literal wrapping the document;
                            // NormalizePostData unwraps it before it is passed on.
                            string documentJson = NormalizePostData(postData);
                            InvokeOnUi(() =>
                                valvinia.mod.alravio.binded.Module.сгенерировать_документ(_connectionString, _userId, documentJson));
                            return Success("{\"ok\":true}");
                        }
                        break;

                    // Accepts any HTTP method. A non-blank POST body wins; otherwise the json_txt
                    // parameter is used. Blank on both gives a 400.
                    case "efrsb.public-message":
                        {
                            string publicationJson = ReadEfrsbPublicationJson(httpMethod, postData, p);
                            if (string.IsNullOrWhiteSpace(publicationJson))
                                return Error("Не переданы данные сообщения ЕФРСБ");

                            // Reading the INNs, the procedure lookup and the bridge call all run
                            // in one InvokeOnUi call. A failure in any of them surfaces here and
                            // the catch below turns it into a 400.
                            InvokeOnUi(() =>
                            {
                                PostEfrsbTradeDraft(publicationJson);
                                return true;
                            });
                            return Success("{\"ok\":true}");
                        }

                    case "statistic.save-lot-info":
                        return Success("{\"ok\":true}");

                    // These five actions need only a non-empty json_txt and do not check the HTTP
                    // method. CallLotAction picks the Module call, and a null result is sent as
                    // the literal null.
                    case "lot.photos-for-preview":
                    case "lot.add-photos":
                    case "lot.attach-km-photos":
                    case "lot.open-photos-folder":
                    case "lot.prepare-photos-for-etp":
                        if (p.ContainsKey("json_txt") && !string.IsNullOrEmpty(p["json_txt"]))
                        {
                            string jsonTxt = p["json_txt"];
                            string json = InvokeOnUi(() => CallLotAction(action, jsonTxt));
                            return Success(json ?? "null");
                        }
                        break;

                    case "lot.delete-photos":
                        if (p.ContainsKey("json_txt") && !string.IsNullOrEmpty(p["json_txt"]))
                        {
                            string jsonTxt = p["json_txt"];
                            // filenames is optional and passed as null when absent. The reply body
                            // is null because the call's result is not used.
                            string filenames = p.ContainsKey("filenames") ? p["filenames"] : null;
                            InvokeOnUi(() =>
                            {
                                valvinia.mod.alravio.binded.Module.lot_delete_photos(_connectionString, Guid.Empty, jsonTxt, filenames);
                                return true;
                            });
                            return Success("null");
                        }
                        break;

                    case "lot.open-photo":
                        if (p.ContainsKey("json_txt") && !string.IsNullOrEmpty(p["json_txt"]))
                        {
                            string jsonTxt = p["json_txt"];
                            // filename is optional and passed as null when absent; as with delete,
                            // the reply body is null.
                            string filename = p.ContainsKey("filename") ? p["filename"] : null;
                            InvokeOnUi(() =>
                            {
                                valvinia.mod.alravio.binded.Module.lot_open_photo(_connectionString, Guid.Empty, jsonTxt, filename);
                                return true;
                            });
                            return Success("null");
                        }
                        break;

            // Same shape as lot.open-photo, but here the Module result is returned.
            case "lot.read-photo-for-etp":
                if (p.ContainsKey("json_txt") && !string.IsNullOrEmpty(p["json_txt"]))
                {
                    string jsonTxt = p["json_txt"];
                    string filename = p.ContainsKey("filename") ? p["filename"] : null;
                    string json = InvokeOnUi(() =>
                        valvinia.mod.alravio.binded.Module.lot_read_photo_for_etp(_connectionString, Guid.Empty, jsonTxt, filename));
                    return Success(json ?? "null");
                }
                break;

            // json_txt falls back to the raw, unnormalized POST body. Both dates accept snake_case
            // or camelCase keys. With neither json_txt nor a body, the request ends in the 400
            // error.
            case "lot.notify-date-change":
                    {
                        string jsonTxt = p.ContainsKey("json_txt") ? p["json_txt"] : null;
                        if (string.IsNullOrEmpty(jsonTxt))
                        {
                            jsonTxt = postData;
                        }
                        if (!string.IsNullOrEmpty(jsonTxt))
                        {
                            string oldDate = FirstParam(p, "old_date", "oldDate");
                            string newDate = FirstParam(p, "new_date", "newDate");
                            string json = InvokeOnUi(() =>
                                valvinia.mod.alravio.binded.Module.lot_notify_date_change(_connectionString, Guid.Empty, jsonTxt, oldDate, newDate));
                            return Success(json ?? "null");
                        }
                    }
                    break;
                }
            }
            catch (Exception ex)
            {
                // The URL as received, not the rewritten one, is logged, and the exception message
                // becomes the 400 body.
                _log.Error("Раздел торгов RETP - ошибка при обработке запроса, url=" + url, ex);
                return Error(ex.Message);
            }

            // Reached for unknown actions and for known ones whose method or parameters did not
            // match.
            return Error("Неизвестный запрос ama-retp");
        }

        /// <summary>
        /// Maps the five shared lot actions to their Module call. It returns null after
        /// lot.open-photos-folder and for any action it does not map.
        /// </summary>
        private string CallLotAction(string action, string jsonTxt)
        {
            switch (action)
            {
                case "lot.photos-for-preview":
                    return valvinia.mod.alravio.binded.Module.lot_photos_for_preview(_connectionString, Guid.Empty, jsonTxt);
                case "lot.add-photos":
                    return valvinia.mod.alravio.binded.Module.lot_add_photos(_connectionString, Guid.Empty, jsonTxt);
                case "lot.attach-km-photos":
                    return valvinia.mod.alravio.binded.Module.lot_attach_km_photos(_connectionString, Guid.Empty, jsonTxt);
                case "lot.open-photos-folder":
                    valvinia.mod.alravio.binded.Module.lot_open_photos_folder(_connectionString, Guid.Empty, jsonTxt);
                    return null;
                case "lot.prepare-photos-for-etp":
                    return valvinia.mod.alravio.binded.Module.lot_prepare_photos_for_etp(_connectionString, Guid.Empty, jsonTxt);
                default:
                    return null;
            }
        }

        /// <summary>
        /// When called from another thread, Control.Invoke runs func on Ui's thread and blocks
        /// until it finishes, so an exception from func reaches this caller. With no Ui, no handle
        /// yet, or when already on the UI thread, func runs directly.
        /// </summary>
        private T InvokeOnUi<T>(Func<T> func)
        {
            var ui = Ui;
            if (ui != null && ui.IsHandleCreated && ui.InvokeRequired)
            {
                return (T)ui.Invoke(func);
            }
            return func();
        }

        /// <summary>
        /// Returns the value of the first listed key that is present with a non-empty value, else
        /// null. With old_date="" and oldDate="x" the result is "x".
        /// </summary>
        private static string FirstParam(Dictionary<string, string> urlParams, params string[] keys)
        {
            foreach (string key in keys)
            {
                if (urlParams.ContainsKey(key) && !string.IsNullOrEmpty(urlParams[key]))
                    return urlParams[key];
            }
            return null;
        }

        /// <summary>
        /// Reads the debtor and manager INNs from the publication and resolves them to ids through
        /// the Module lookup. It then hands manager_id, procedure_id and deptor_id, the raw JSON
        /// and Ui as owner window to the bridge. A missing party gives a null INN that is still
        /// passed to the lookup.
        /// </summary>
        private void PostEfrsbTradeDraft(string publicationJson)
        {
            string debtorInn = ReadInn(publicationJson, "должник");
            string managerInn = ReadInn(publicationJson, "АУ");
            var identifiers = valvinia.mod.alravio.binded.Module.найти_процедуру_по_инн(_connectionString, managerInn, debtorInn);
            _bridge.PostEfrsbTradeDraft(identifiers.manager_id, identifiers.procedure_id, identifiers.deptor_id, publicationJson, Ui);
        }

        /// <summary>
        /// A POST body is preferred and normalized, while the json_txt fallback is returned as is.
        /// The method comparison here ignores case, unlike the exact "GET" and "POST" checks in
        /// Handle.
        /// </summary>
        private static string ReadEfrsbPublicationJson(string httpMethod, string postData, Dictionary<string, string> urlParams)
        {
            if (string.Equals(httpMethod, "POST", StringComparison.OrdinalIgnoreCase) && !string.IsNullOrWhiteSpace(postData))
                return NormalizePostData(postData);

            if (urlParams.TryGetValue("json_txt", out string json) && !string.IsNullOrWhiteSpace(json))
                return json;

            return null;
        }

        /// <summary>
        /// Deserializes the whole publication on each call and looks up root[partyName]["ИНН"]. It
        /// returns null when either level is missing, null or not an object. A non-string value
        /// goes through ToString, so a numeric 7707 gives "7707". Malformed JSON throws.
        /// </summary>
        private static string ReadInn(string publicationJson, string partyName)
        {
            var jsonSerializer = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };
            var root = jsonSerializer.Deserialize<Dictionary<string, object>>(publicationJson);
            if (root == null || !root.TryGetValue(partyName, out object partyObj) || partyObj == null)
                return null;

            var party = partyObj as Dictionary<string, object>;
            if (party == null || !party.TryGetValue("ИНН", out object innObj) || innObj == null)
                return null;

            return innObj.ToString();
        }

        /// <summary>
        /// Trims the body and, when it starts with a quote, tries to read it as one JSON string
        /// literal, so "\"{\\\"a\\\":1}\"" becomes {"a":1}. A failed parse or a null result leaves
        /// the trimmed text. Null or whitespace input is returned unchanged and untrimmed.
        /// </summary>
        private static string NormalizePostData(string postData)
        {
            if (string.IsNullOrWhiteSpace(postData))
                return postData;

            string normalized = postData.Trim();
            if (normalized.Length >= 2 && normalized[0] == '"')
            {
                try
                {
                    var jsonSerializer = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };
                    return jsonSerializer.Deserialize<string>(normalized) ?? normalized;
                }
                catch
                {
                    return normalized;
                }
            }

            return normalized;
        }

        /// <summary>
        /// Splits ama_ids on commas, dropping empty entries without trimming, so "a,,b" gives [a,
        /// b] and "a, b" gives [a, " b"]. An absent or empty value yields an empty array.
        /// </summary>
        private static string[] ParseAmaIds(Dictionary<string, string> urlParams)
        {
            if (!urlParams.ContainsKey("ama_ids") || string.IsNullOrEmpty(urlParams["ama_ids"]))
                return new string[0];

            return urlParams["ama_ids"]
                .Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        /// Null JSON becomes an empty body, still with status 200.
        /// </summary>
        private static AjaxHandleResult Success(string json)
        {
            return new AjaxHandleResult
            {
                Handled = true,
                StatusCode = 200,
                ResponseBody = json ?? string.Empty
            };
        }

        /// <summary>
        /// Serializing an anonymous object yields {"message":...} with quotes in the text escaped.
        /// </summary>
        private static AjaxHandleResult Error(string message)
        {
            var jsonSerializer = new JavaScriptSerializer();
            return new AjaxHandleResult
            {
                Handled = true,
                StatusCode = 400,
                ResponseBody = jsonSerializer.Serialize(new { message })
            };
        }
    }

    /// <summary>
    /// Outcome of Handle. Handled false means the URL was not for the handler, and the other fields
    /// are then left unset.
    /// </summary>
    class AjaxHandleResult
    {
        public bool Handled { get; set; }
        public int StatusCode { get; set; }
        public string ResponseBody { get; set; }

        /// <summary>
        /// One shared instance is returned every time, so changing its properties would show in
        /// every later NotHandled result.
        /// </summary>
        public static AjaxHandleResult NotHandled { get; } = new AjaxHandleResult { Handled = false };
    }
}
