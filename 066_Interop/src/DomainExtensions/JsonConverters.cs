/*
 * Converts dates and decimals between .NET values and the text forms used in these JSON bodies.
 * Dates are written as "dd.MM.yyyy" and decimals as strings with two places and a comma separator.
 * Reading is lenient and returns null instead of throwing when the text does not match.
 */
using System;
using System.Globalization;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

// ReSharper disable once CheckNamespace
namespace DomainExtensions
{
    internal class JsonConverters
    {
        public class DateJsonConverter : JsonConverter
        {
            /// <summary>
            /// Json.NET does not consult CanConvert for converters applied through
            /// JsonConverterAttribute, as on the date properties here.
            /// </summary>
            public override bool CanConvert(Type objectType)
            {
                // это нам несильно важно
                return true;
            }

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                var value = reader.Value?.ToString();
                // Only the exact pattern parses: "05.03.2021" gives 5 March 2021, while
                // "2021-03-05", "5.3.2021" or a missing value fall through to null.
                if (DateTime.TryParseExact(value, "dd.MM.yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, out var retval))
                {
                    return retval.Date;
                }
                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                // A boxed DateTime? that has a value boxes as DateTime, so it takes this branch; a
                // value of any other type writes null.
                if (value.GetType().Equals(typeof(DateTime)))
                {
                    serializer.Serialize(writer, ((DateTime)value).ToString("dd.MM.yyyy"));
                }
                else
                {
                    serializer.Serialize(writer, null);
                }
            }
        }

        public class DecimalJsonConverter : JsonConverter
        {
            public override bool CanConvert(Type objectType) => objectType == typeof(decimal) || objectType == typeof(decimal?);

            public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
            {
                var value = reader.Value?.ToString();
                // A numeric JSON token arrives as a double whose ToString follows the current
                // culture, so under a comma-separator culture 1234.5 becomes "1234,5". Swapping
                // commas for dots lets the invariant parse accept it.
                if (!string.IsNullOrEmpty(value))
                    value = value.Replace(",", ".");

                if (decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out var result)) return result;
                // Text that still fails to parse yields null; for example, "1,234.5" becomes
                // "1.234.5".
                return null;
            }

            public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
            {
                if (value != null && CanConvert(value.GetType()))
                {
                    // Two decimals without group separators, formatted invariantly, then the dot
                    // becomes a comma: 1234567.5 gives "1234567,50" under any culture.
                    var valueStr = string.Format(CultureInfo.InvariantCulture, "{0:0.00}", value).Replace(".", ",");
                    serializer.Serialize(writer, valueStr);
                }
                else
                {
                    serializer.Serialize(writer, null);
                }
            }
        }
    }
}
