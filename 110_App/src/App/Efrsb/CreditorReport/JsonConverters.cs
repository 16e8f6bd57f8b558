/*
 * Provides two Newtonsoft.Json converters that are attached to single properties (see
 * ReportSummary) to turn dates and decimals into text and back, using fixed formats taken from
 * StringTable. DateConverter2 reads a string in an exact date format and writes a DateTime back in
 * that same format. It uses null for anything it cannot handle. DecimalConverter accepts numbers
 * written with group separators and a local decimal separator, and normalises them to the
 * invariant form before parsing. When writing, it reverses that separator swap. On unparsable
 * input both converters fall back to null or zero instead of throwing.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;
using App.Resources;

namespace App.Efrsb.CreditorReport
{
    /// <summary>
    /// Serves only as a container for the nested converters; its instances hold no state.
    /// </summary>
    internal class JsonConverters
    {
        public JsonConverters()
        {
        }

        public class DateConverter2 : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                // Returns true for every type, so if this converter were registered on a
                // serializer it would claim all values; in the shown code it is attached through a
                // property attribute instead.
                return true;
            }

            public override object ReadJson(JsonReader reader, Type objectType,
                object existingValue, JsonSerializer serializer)
            {
                DateTime newValue;
                // A null token gives a null string, so TryParseExact fails and null is returned;
                // text that does not match the format exactly also gives null. Only the date part
                // of a successful parse is kept.
                if (DateTime.TryParseExact(reader.Value?.ToString(), StringTable.DateFormat(), CultureInfo.InvariantCulture,
                        DateTimeStyles.None, out newValue))
                    return newValue.Date;

                return null;
            }

            public override void WriteJson(JsonWriter writer, object valueObject, JsonSerializer serializer)
            {
                // Only a value whose runtime type is exactly DateTime is written as formatted
                // text; every other value is written as JSON null.
                if (valueObject.GetType().Equals(typeof(DateTime)))
                {
                    serializer.Serialize(writer, ((DateTime)valueObject).ToString(StringTable.DateFormat()));
                    return;
                }

                serializer.Serialize(writer, null);
            }
        }

        public class DecimalConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType)
            {
                return objectType == typeof(decimal) || objectType == typeof(decimal?);
            }

            public override object ReadJson(JsonReader reader, Type objectType, object objectValue, JsonSerializer serializer)
            {
                // Sets the fallback for missing or bad input: a nullable target gets null, and a
                // plain decimal target gets 0.
                bool isNullable = objectType == typeof(decimal?);
                if (reader.TokenType == JsonToken.Null)
                {
                    return isNullable
                        ? (decimal?)null
                        : 0m;
                }

                string text = reader.Value?.ToString();
                if (string.IsNullOrWhiteSpace(text))
                {
                    if (!isNullable)
                        return 0m;

                    return null;
                }

                // Strips both group separators and replaces the local decimal separator with the
                // invariant one, so that text in the local format parses under InvariantCulture.
                text = text.Replace(StringTable.GroupSeparator(), string.Empty).Replace(StringTable.GroupSeparatorAlt(), string.Empty).Replace(StringTable.LocalDecimalSeparator(), StringTable.InvariantDecimalSeparator());
                decimal result;
                if (decimal.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, out result))
                    return result;

                if (!isNullable)
                    return 0m;

                return null;
            }

            public override void WriteJson(JsonWriter writer, object valueObject, JsonSerializer serializer)
            {
                if (valueObject != null && CanConvert(valueObject.GetType()))
                {
                    // Formats the value with the shared format string, then swaps the invariant
                    // decimal separator back to the local one, which mirrors the normalisation in
                    // ReadJson.
                    var value = string.Format(StringTable.CachedString973(), valueObject).Replace(StringTable.InvariantDecimalSeparator(), StringTable.LocalDecimalSeparator());
                    serializer.Serialize(writer, value);
                    return;
                }

                serializer.Serialize(writer, null);
            }
        }
    }
}
