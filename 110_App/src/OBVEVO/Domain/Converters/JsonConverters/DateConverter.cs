/*
 * Newtonsoft converter for nullable dates. It reads several day-first text formats with the
 * Russian culture and writes a date as dd.MM.yyyy text. Unparsable input and DateTime.MinValue
 * both become null. Subclasses change the protected formats and culture.
 */
using Newtonsoft.Json;
using System;
using System.Globalization;

namespace OBVEVO.Domain.Converters.JsonConverters
{
    public class DateConverter : JsonConverter<DateTime?>
    {
        /// <summary>
        /// Left at its default, DateTimeStyles.None, for both parse attempts.
        /// </summary>
        protected DateTimeStyles _styles;
        protected string[] _incomingFormats = { "dd.MM.yyyy", "dd.MM.yy" };
        protected string _outcomingFormat = "dd.MM.yyyy";
        protected IFormatProvider _formatProvider = new CultureInfo("ru-RU");

        public override DateTime? ReadJson(JsonReader reader, Type objectType, DateTime? existingValue, bool hasExistingValue, JsonSerializer serializer)
        {
            string currentDateTime = reader.Value?.ToString();
            if (currentDateTime == null)
            {
                // Activator.CreateInstance on Nullable<DateTime> returns null, so a JSON null
                // gives a null date.
                return (DateTime?)Activator.CreateInstance(objectType);
            }

            var val = DateTime.MinValue;
            // Exact formats are tried first; for example, "05.03.21" matches dd.MM.yy and gives 5
            // March 2021. Anything else falls back to a culture-aware general parse.
            if (DateTime.TryParseExact(currentDateTime, _incomingFormats, _formatProvider, _styles, out val) ||
                DateTime.TryParse(currentDateTime, _formatProvider, _styles, out val))
            {
                return new DateTime?(val);
            }

            return (DateTime?)Activator.CreateInstance(objectType);
        }

        public override void WriteJson(JsonWriter writer, DateTime? value, JsonSerializer serializer)
        {
            if (value.GetType().Equals(typeof(DateTime)))
            {
                var itValue = (DateTime)value;
                // MinValue is written as null, so it never appears as a date in the output.
                if (itValue != DateTime.MinValue)
                {
                    serializer.Serialize(writer, itValue.ToString(_outcomingFormat, _formatProvider));
                    return;
                }
                serializer.Serialize(writer, null);
                return;
            }

            serializer.Serialize(writer, null);
        }
    }
}
