/*
 * Holds a Json.NET converter that writes DateTime values as day.month.year text and reads such
 * text back into dates, turning anything else into null.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;

namespace GARTARO.Data.CS
{
    public class JsonConvertorAddition
    {
        /// <summary>
        /// Конвертеры для json с датами
        /// </summary>
        public class DateConverter : JsonConverter
        {
            /// <summary>
            /// Accepts every type, so it applies to whatever it is attached to; values that are not
            /// dates come out as null on both read and write.
            /// </summary>
            public override bool CanConvert(Type objectType)
            {
                return true;
            }

            /// <summary>
            /// Example: the token "23.01.2017" becomes 23 Jan 2017 at midnight, while "2017-01-23",
            /// an empty token or a null token value fails TryParseExact and gives a null DateTime?.
            /// </summary>
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue,
                JsonSerializer serializer)
            {
                // Преобразовываем значение в строку и разбираем её в формате dd.MM.yyyy (23.01.2017)
                // если не получилось то по умолчанию (null)
                return DateTime.TryParseExact(reader.Value?.ToString(),
                    "dd.MM.yyyy",
                    CultureInfo.InvariantCulture,
                    DateTimeStyles.None,
                    out DateTime resDateTime)
                    ? resDateTime.Date
                    : (DateTime?)null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // This is an exact type test, so a boxed DateTime is written as "dd.MM.yyyy" text
                // and any other value is written as JSON null, which reads back as null.
                if (value.GetType() == typeof(DateTime))
                {
                    serializer.Serialize(writer, ((DateTime)value).ToString("dd.MM.yyyy"));
                }
                else
                {
                    serializer.Serialize(writer, null);
                }
            }
        }
    }
}
