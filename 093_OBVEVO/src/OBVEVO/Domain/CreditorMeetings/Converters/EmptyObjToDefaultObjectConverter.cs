/*
 * Turns any JSON value into an instance of T: a JSON object fills a fresh T, while a string,
 * number, array or null yields a plain new T. On writing, a value that CompareTo ranks equal to a
 * cached new T is replaced by that instance's DefaultWriteObject, and anything else is serialized
 * as is.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Converters
{
    /// <summary>
    /// Преобразует пустые строки либо массивы в экземпляары объекта типа T
    /// </summary>
    public class EmptyObjToDefaultObjectConverter<T> : JsonConverter where T : class, IDefaultSerializable, new()
    {
        private T value = new T();

        public override bool CanConvert(Type objectType)
        {
            return true;
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var c = serializer.Deserialize(reader) as JContainer;
            if (c != null && c.Type == JTokenType.Object)
            {
                var jObj = c as JObject;
                var nTadr = new T();
                // An empty object {} skips Populate and returns the freshly built T directly.
                if (!jObj.HasValues)
                    return nTadr;
                serializer.Populate(jObj.CreateReader(), nTadr);
                return nTadr;
            }
            return new T();
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            if (this.value.CompareTo(value) == 0)
            {
                serializer.Serialize(writer, this.value.DefaultWriteObject);
                return;
            }
            serializer.Serialize(writer, value);
        }
    }
}
