/*
 * Holds three dates of a procedure and reads and writes each one as a JSON string in "dd.MM.yyyy"
 * form through a private converter attached to every property. Unreadable input is turned into
 * null, or into DateTime.MinValue for the one non-nullable date, instead of failing
 * deserialization.
 */
using Newtonsoft.Json;
using System;
using System.Globalization;

namespace OBVEVO.Domain.Procedures
{
    public class ProcedureContinueInfo
    {
        [JsonConverter(typeof(DateOnlyConverter))]
        public DateTime? CourtDocDate { get; set; } //Дата определения суда о продлении
        [JsonConverter(typeof(DateOnlyConverter))]
        public DateTime? ResoluteDate { get; set; } //Дата заключения
        [JsonConverter(typeof(DateOnlyConverter))]
        public DateTime ProcedureContinueDate { get; set; } //Дата продления процедуры

        private class DateOnlyConverter : JsonConverter
        {
            /// <summary>
            /// The converter is reached only through the attributes on these properties, so it
            /// accepts any type it is asked about.
            /// </summary>
            public override bool CanConvert(Type objectType)
            {
                return true;
            }

            /// <summary>
            /// Any text that does not match "dd.MM.yyyy" exactly, null included, becomes null, or
            /// DateTime.MinValue for a non-nullable target, rather than raising an error.
            /// </summary>
            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                string dateLine = reader.Value?.ToString();
                DateTime result = DateTime.MinValue;
                // For example, "05.03.2021" gives 5 March 2021 at midnight. A null token or
                // "2021-03-05" fails the exact match and falls through to the lines below.
                if (DateTime.TryParseExact(dateLine, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
                {
                    return result.Date;
                }

                // A DateTime? property arrives as Nullable<DateTime>, not typeof(DateTime), so
                // only ProcedureContinueDate gets MinValue here and the two nullable dates get
                // null.
                if (objectType == typeof(DateTime))
                {
                    return DateTime.MinValue;
                }
                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // A DateTime? that has a value is boxed as a plain DateTime, so nullable dates
                // take this branch too and are written as text such as "05.03.2021".
                if (value.GetType().Equals(typeof(DateTime)))
                {
                    var dateValue = (DateTime)value;
                    serializer.Serialize(writer, dateValue.ToString("dd.MM.yyyy"));
                }
                else
                {
                    serializer.Serialize(writer, null);
                }
            }
        }
    }
}
