/*
 * Newtonsoft converter that turns any JSON value whose text parses as a decimal into that number,
 * and everything else, including null and empty strings, into null.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Converters.JsonConverters
{
    internal class DecimalOrNullConverter : JsonConverter<Decimal?>
    {
        public override Decimal? ReadJson(JsonReader reader, Type objectType, Decimal? existingValue, bool hasExistingValue, JsonSerializer serializer)
        {
            string currentValue = reader.Value?.ToString();
            decimal val;
            // Parsing uses the current culture, so the decimal separator it accepts depends on the
            // machine's settings.
            if (decimal.TryParse(currentValue, out val))
            {
                return new decimal?(val);
            }

            return (decimal?)Activator.CreateInstance(objectType);
        }

        public override void WriteJson(JsonWriter writer, Decimal? value, JsonSerializer serializer)
        {
            if (value.GetType().Equals(typeof(decimal)))
            {
                serializer.Serialize(writer, value);
                return;
            }

            serializer.Serialize(writer, null);
        }
    }
}
