/*
 * Reads only a JSON object into T. Any other token, an array included, is dropped, and a new T
 * with its constructor defaults is returned instead. Writing passes the value straight to the
 * serializer.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Converters
{
    /// <summary>
    /// Преобразует пустые строки либо массивы в экземпляры объекта типа T
    /// </summary>
    public class NonObjectToObjectConverter<T> : JsonConverter where T : class, new()
    {
        public override bool CanConvert(Type objectType)
        {
            return true;
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var c = serializer.Deserialize(reader) as JContainer;
            T nTadr = new T();
            // Unlike EmptyObjToDefaultObjectConverter, an empty object still goes through
            // Populate, which leaves T unchanged.
            if (c != null && c.Type == JTokenType.Object)
            {
                var jObj = c as JObject;
                serializer.Populate(jObj.CreateReader(), nTadr);
            }
            return nTadr;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            serializer.Serialize(writer, value);
        }
    }
}
