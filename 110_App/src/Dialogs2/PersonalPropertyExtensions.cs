/*
 * Extension helpers that read fields from a dictionary built from JSON, or filter items by a field
 * inside their JSON. Each helper returns a neutral value (false, an empty string or 0) for a
 * missing, null or empty field. The two methods that parse JSON catch and log every exception
 * instead of passing it on.
 */
namespace Dialogs2
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;
    using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;
    using log4net;
    using Newtonsoft.Json.Linq;


    /// <summary>
    /// Метод расширения для JSON-сериализованной строки
    /// </summary>
    internal static class PersonalPropertyExtensions
    {
        /// <summary>
        /// Здесь получаем значение по значению внутри JSON строки по ключу
        /// </summary>
        /// <param name="source">Исходная строка</param>
        /// <param name="key">ключ</param>
        /// <param name="reportString">значение</param>
        /// <returns>Список элементов</returns>
        public static IEnumerable<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> WhereJsonFieldEquals(
             this IEnumerable<OBVEVO.Domain.PersonalProperty.PersonalPropertyItem> source,
             string key,
             string reportString)
        {
            // Where runs lazily, so each item's ItemInfo is parsed again every time the result is
            // enumerated.
            return source.Where(item =>
            {
                // The try sits inside the lambda, so a bad ItemInfo drops only that item and the
                // rest of the sequence is still checked.
                try
                {
                    Dictionary<string, object> deserialized =
                        JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);

                    // The values are compared as exact, case-sensitive strings. For example,
                    // ItemInfo {"Kind":"A"} with key "Kind" and reportString "A" matches, but "a"
                    // does not.
                    if (deserialized.ContainsKey(key) &&
                        deserialized.TryGetValue(key, out object jsonValue) &&
                        jsonValue != null &&
                        !String.IsNullOrEmpty(jsonValue.ToString()))
                        return jsonValue.ToString() == reportString;
                }
                catch (Exception ex)
                {
                    logger.ErrorFormat(App.Resources.StringTable.dkt(), ex);
                }

                // A missing or empty field, a value that does not match, or a parse error all
                // leave the item out.
                return false;
            });
        }
        
        /// <summary>
        /// Здесь получаем значение по значению внутри JSON строки по ключу
        /// </summary>
        /// <param name="source">Исходная строка</param>
        /// <param name="key">ключ</param>
        /// <param name="reportString">значение</param>
        /// <returns>Значение</returns>
        public static string GetNestedJsonString(this IDictionary<string, object> source, string key, string reportString)
        {
            try
            {
                // The value under key must itself be JSON text, or an object whose ToString gives
                // JSON, because it is parsed again below.
                if (!source.ContainsKey(key) || 
                    !source.TryGetValue(key, out var addressJson))
                    return string.Empty;

                Dictionary<string, object> deserialized = 
                    JsonConvert.DeserializeObject<Dictionary<string, object>>(
                    addressJson.ToString());

                // For example, source["Address"] = "{\"City\":\"X\"}" with reportString "City"
                // gives "X".
                if (!deserialized.ContainsKey(reportString) ||
                    !deserialized.TryGetValue(reportString, out object jsonValue) ||
                    jsonValue == null ||
                    String.IsNullOrEmpty(jsonValue.ToString()))
                    return string.Empty;

                return jsonValue.ToString();
            }
            catch (Exception ex)
            {
                logger.ErrorFormat(App.Resources.StringTable.BoP(), ex);
            }

            // Reached only after an exception. A missing field has already returned through the
            // earlier checks.
            return string.Empty;
        }

        public static string GetString(this IDictionary<string, object> source, string key)
        {
            // Unlike its neighbours, this method has no try, so any exception from source reaches
            // the caller.
            if (!source.ContainsKey(key) || 
                !source.TryGetValue(key, out var jsonValue) ||
                jsonValue == null ||
                String.IsNullOrEmpty(jsonValue.ToString()))
                return string.Empty;

            return jsonValue.ToString();
        }
        
        /// <summary>
        /// Здесь получаем значение по значению внутри JSON строки по ключу
        /// </summary>
        /// <param name="source">Исходная строка</param>
        /// <param name="key">ключ</param>
        /// <returns>Значение</returns>
        public static double GetDouble(this IDictionary<string, object> source, string key)
        {
            double result = 0;
                
            if (source.ContainsKey(key) && 
                source.TryGetValue(key, out var jsonValue) &&
                jsonValue != null)
            {
                // The text is changed by a resource-defined Replace before parsing. If TryParse
                // fails, it sets result to 0, so any text that cannot be parsed also yields 0.
                double.TryParse(jsonValue.ToString().Replace(App.Resources.StringTable.BJ(), App.Resources.StringTable.Pf()), out result);
            }

            return result;
        }

        /// <summary>
        /// Логгер сообщений
        /// </summary>
        private static readonly ILog logger = LogManager.GetLogger(typeof(PersonalPropertyExtensions));
    }
}
