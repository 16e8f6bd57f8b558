/*
 * Json.NET converter that reads and writes dates as text in the single format
 * StringTable.DateFormat, using the invariant culture.
 */
using System;
using System.Globalization;
using App.Resources;
using Newtonsoft.Json;

namespace App.DocumentScanning
{
    public class JsonConverters
    {
        public class DateJsonConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                // True for every type, so the converter handles any value it is attached to.
                return true;
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                // A token that does not match the format exactly, or a null token, yields null
                // instead of an error; a match keeps only the date part.
                if (DateTime.TryParseExact
                      (reader.Value?.ToString(), StringTable.DateFormat(), CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime result))
                {
                    return result.Date;
                }

                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // Non-DateTime values are written as JSON null.
                if (value.GetType().Equals(typeof(DateTime)))
                    serializer.Serialize(writer, ((DateTime) value).ToString(StringTable.DateFormat()));
                else
                    serializer.Serialize(writer, null);
            }
        }
    }
}
