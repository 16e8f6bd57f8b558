/*
 * Lets a SortedMembers-derived value arrive either as a JSON object or as a bare array of creditor
 * members, and writes it back in the matching shape.
 */
namespace OBVEVO.Domain.CreditorMeetings.Converters
{
	using System;
	using System.Collections.Generic;
	using Member;
	using Newtonsoft.Json;
	using Newtonsoft.Json.Linq;
	/// <summary>
	/// Конвретер SortedMembers -> Массив кредиторов
	/// </summary>
	public class MemberArrayToSortedConverter<T> : JsonConverter where T : SortedMembers, new()
	{
		public override bool CanConvert(Type objectType) => true;

		public override object ReadJson(JsonReader reader, Type objectType, object existingValue, 
			JsonSerializer serializer)
		{
			// Deserializing without a type yields a token tree; primitives and null fail the cast
			// and fall through to an empty T.
			var serObj = serializer.Deserialize(reader) as JContainer;
			var obj = new T();
			if (serObj != null && serObj.Type == JTokenType.Object)
			{
				var jObj = serObj as JObject;
				serializer.Populate(jObj.CreateReader(), obj);
				return obj;
			}

			if(serObj != null && serObj.Type == JTokenType.Array)
			{
				var jArr = serObj as JArray;
				var tmp = new List<CreditorMember>();
				serializer.Populate(jArr.CreateReader(), tmp);
				// A bare array fills only CommCreditorsWithoutVote.
				obj.CommCreditorsWithoutVote = tmp.ToArray();

			}

			return obj;
		}

		public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
		{
			var obj = value as T;
			if(obj == null)
			{
				// A null value is written as [] rather than null.
				serializer.Serialize(writer, new object[0]);
				return;
			}
			if (obj.HasCreditors)
			{
				serializer.Serialize(writer, obj);
				return;
			}
			// Without creditors only the array is written, so array input reads back the same way.
			serializer.Serialize(writer, obj.CommCreditorsWithoutVote);
		}
	}
}
