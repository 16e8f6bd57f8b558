/*
 * Converters that never return null for an object-typed property. A JSON object is populated into
 * a new T, and any other token yields a fresh default T. The second converter also writes a value
 * that compares equal to a default-constructed T as that type's DefaultWriteObject.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace OBVEVO.Domain.CreditorMeetings.Converters
{
	/// <summary>
	/// Конвертер объектов json с сообщением о не объекте в свойстве сообщения.
	/// Возвращает новый объект
	/// </summary>
	public class NonObjectToObjectConverter<T> : JsonConverter where T : class, new()
	{
		public override bool CanConvert(Type objectType) => true;

		public override object ReadJson(JsonReader reader, Type objectType, object existingValue, 
			JsonSerializer serializer)
		{
			// For example, an array, a string or null all give new T() with no fields set.
			var serObj = serializer.Deserialize(reader) as JContainer;
			var obj = new T();
			if (serObj != null && serObj.Type == JTokenType.Object)
			{
				var jObj = serObj as JObject;
				serializer.Populate(jObj.CreateReader(), obj);
			}
			return obj;
		}

		public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
		{
			serializer.Serialize(writer, value);
		}
	}

	public class EmptyObjToDefaultObjectConverter<T> : JsonConverter where T : class, IDefaultSerializable, new()
	{
		public override bool CanConvert(Type objectType) => true;

		public override object ReadJson(JsonReader reader, Type objectType, object existingValue,
			JsonSerializer serializer)
		{
			var serObj = serializer.Deserialize(reader) as JContainer;
			if (serObj != null && serObj.Type == JTokenType.Object)
			{
				var jObj = serObj as JObject;
				var obj = new T();

				// For {} the new T is returned without populating, which gives the same result.
				if (!jObj.HasValues)
				{
					return obj;
				}

				serializer.Populate(jObj.CreateReader(), obj);
				return obj;
			}
			return new T();
		}

		public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
		{
			// For example, a DefaultVote whose collections are all null and whose
			// MaxCandidatesCount is 0 compares equal to the baseline and is written as an empty
			// array.
			if (_emptyLinkObject.CompareTo(value) == 0)
			{
				serializer.Serialize(writer, _emptyLinkObject.DefaultWriteObject);
			}
			else
			{
				serializer.Serialize(writer, value);
			}
		}
		/// <summary>
		/// One baseline instance per converter, used only for comparison and for its
		/// DefaultWriteObject.
		/// </summary>
		private T _emptyLinkObject = new T();
	
	}
}
