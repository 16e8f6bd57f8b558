/*
 * Carries a procedure's court document, resolution and continuation dates. A private converter
 * attached to each property maps them to and from JSON as "dd.MM.yyyy" text.
 */
using Newtonsoft.Json;
using System;
using System.Globalization;

namespace OBVEVO.Domain.Procedures
{
    public class ProcedureContinueInfo
    {
        [JsonConverter(typeof(DateConverter))]
        public DateTime? CourtDocDate { get; set; }
        [JsonConverter(typeof(DateConverter))]
        public DateTime? ResoluteDate { get; set; }
        [JsonConverter(typeof(DateConverter))]
        public DateTime ProcedureContinueDate { get; set; }

        private class DateConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                // True for any type, so the converter depends on being attached only by attribute
                // to these date properties.
                return true;
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                // Only the exact "dd.MM.yyyy" form is accepted; anything else, including a null
                // token, gives null, or DateTime.MinValue for the non-nullable
                // ProcedureContinueDate.
                if (DateTime.TryParseExact(reader.Value?.ToString(), "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out var dt))
                {
                    return dt.Date;
                }
                // For the nullable properties objectType is Nullable<DateTime>, not DateTime, so
                // they get null here. Only ProcedureContinueDate falls back to MinValue.
                if (objectType == typeof(DateTime))
                {
                    return DateTime.MinValue;
                }
                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // A boxed non-null DateTime? reports its type as DateTime, so both property kinds
                // take the first branch and are written as day.month.year text. Any other value
                // type is written as JSON null.
                var t = value.GetType();
                if (t == typeof(DateTime))
                {
                    var obj = (DateTime)value;
                    serializer.Serialize(writer, obj.ToString("dd.MM.yyyy"));
                }
                else
                {
                    serializer.Serialize(writer, null);
                }
            }
        }
    }
}
