/*
 * Builds the BrowserAjaxResult values that AJAX handlers hand back to the browser page: plain 200
 * answers, JSON-serialized objects, file downloads and error replies. Failures in serialization
 * and calls to HandleError both end in AnswerError, so callers get a result with Success false
 * instead of an exception.
 */
using valvinia.evrono.Classes.Actions;
using valvinia.evrono.Classes.Helpers;
using valvinia.evrono.Forms;
using valvinia.mod.evrono;
using log4net;
using Newtonsoft.Json;
using System;
using System.Windows.Forms;
using valvinia.evrono.Models;

namespace valvinia.evrono.Classes
{
    public class Ajax
    {
        private static ILog log = LogManager.GetLogger(typeof(Ajax));
        /// <summary>
        /// Any exception from JsonConvert is logged only at Debug level and replaced by a 400
        /// answer with a fixed message, so the caller never sees the original error text.
        /// </summary>
        public static BrowserAjaxResult AnswerSerializeOk(object obj, bool indented = false)
        {
            try {
                return AnswerOk(JsonConvert.SerializeObject(obj, indented ? Formatting.Indented : Formatting.None));
            } catch (Exception e) {
                log.Debug("Error serialize: " + e.Message);
                return AnswerError("Ошибка сериализации", 400);
            }
        }

        public static BrowserAjaxResult AnswerOk(string content, string contentType = "application/json")
        {
            return new BrowserAjaxResult
            {
                Success = true,
                StatusCode = 200,
                StatusText = "OK",
                ContentType = contentType,
                Content = content
            };
        }


        /// <summary>
        /// The filename is placed between quotes in an attachment header, which asks the browser to
        /// download the content rather than display it.
        /// </summary>
        public static BrowserAjaxResult AnswerFile(string content, string contentType, string filename)
        {
            return new BrowserAjaxResult
            {
                Success = true,
                StatusCode = 200,
                StatusText = "OK",
                ContentType = contentType,
                Content = content,
                ContentDisposition = "attachment; filename=\"" + filename + "\""
            };
        }

        /// <summary>
        /// StatusText is "Bad Request" only for 400, and any other code, for example 404, is
        /// labelled "Internal Server Error". The message is serialized as a JSON string, so the
        /// text ok becomes "ok" with quotes, which a JSON parser on the page can read.
        /// </summary>
        public static BrowserAjaxResult AnswerError(string jmessage, int statusCode = 400)
        {
            return new BrowserAjaxResult
            {
                Success = false,
                StatusCode = statusCode,
                StatusText = statusCode == 400 ? "Bad Request" : "Internal Server Error",
                ContentType = "application/json",
                Content = JsonConvert.SerializeObject(jmessage)
            };
        }
        
        /// <summary>
        /// Стандартный способ обработки ошибок для ajax_* методов
        /// </summary>
        public static BrowserAjaxResult HandleError(string message, Exception ex = null)
        {
            // The exception may be null, and the reply is always a 400 with the same message that
            // was logged.
            log.Error(message, ex);
            return AnswerError(message, 400);
        }
    }
}
