/*
 * Holds an opened date and optional closed and expiry dates. A private converter writes them to
 * JSON text in one fixed format and reads them back without their time part.
 */
using Newtonsoft.Json;
using App.Resources;
using System;
using System.Globalization;

namespace App.Shared
{
    public class OptionalDates
    {
        private DateTime? _closedDate;
        private DateTime _openedDate;
        private DateTime? _expiryDate;

        [JsonConverter(typeof(DateTimeJsonConverter))]
        public DateTime? ClosedDate
        {
            get => _closedDate;
            set => _closedDate = value;
        }

        [JsonConverter(typeof(DateTimeJsonConverter))]
        public DateTime OpenedDate
        {
            get => _openedDate;
            set => _openedDate = value;
        }

        [JsonConverter(typeof(DateTimeJsonConverter))]
        public DateTime? ExpiryDate
        {
            get => _expiryDate;
            set => _expiryDate = value;
        }

        private class DateTimeJsonConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                return true;
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                // Any value that does not parse exactly in the format, including a null token,
                // yields null rather than an exception. A successful parse keeps only the date, so
                // any time of day in the text is dropped.
                var str = reader.Value?.ToString();
                var date = DateTime.MinValue;

                var cultureInfo = CultureInfo.InvariantCulture;
                var dateTimeStyles = DateTimeStyles.None;

                if (DateTime.TryParseExact(str, StringTable.ci(), cultureInfo, dateTimeStyles, out date)) return date.Date;

                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // A boxed DateTime? that has a value boxes as a plain DateTime, so both property
                // kinds take this branch and are written in the same format ReadJson expects.
                if (value.GetType().Equals(typeof(DateTime)))
                {
                    var dateValue = (DateTime)value;
                    serializer.Serialize(writer, dateValue.ToString(StringTable.ci()));
                }
                else serializer.Serialize(writer, null);
            }
        }
    }
}
