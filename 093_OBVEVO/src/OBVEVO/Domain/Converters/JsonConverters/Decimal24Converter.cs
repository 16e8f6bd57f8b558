/*
 * Reads and writes nullable decimals for Newtonsoft.Json, turning any token that does not parse as
 * a decimal into null instead of failing.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.Converters.JsonConverters
{
  internal class Decimal24Converter : JsonConverter<Decimal?>
  {
    public override Decimal? ReadJson(
      JsonReader reader,
      Type objectType,
      Decimal? existingValue,
      bool hasExistingValue,
      JsonSerializer serializer)
    {
      Decimal result;
      // Parsing uses the current culture; a null token also gives null, because
      // Activator.CreateInstance of a Nullable type returns null.
      return Decimal.TryParse(reader.Value?.ToString(), out result) ? new Decimal?(result) : (Decimal?) Activator.CreateInstance(objectType);
    }

    public override void WriteJson(JsonWriter writer, Decimal? value, JsonSerializer serializer)
    {
      if (!((object) value).GetType().Equals(typeof (Decimal)))
        serializer.Serialize(writer, (object) null);
      else
        serializer.Serialize(writer, (object) value);
    }
  }
}
