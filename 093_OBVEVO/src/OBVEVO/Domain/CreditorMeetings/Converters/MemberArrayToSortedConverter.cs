/*
 * Lets a SortedMembers value travel as either a JSON object or a bare array. Reading an object
 * populates a new T, reading an array fills only CommCreditorsWithoutVote, and anything else gives
 * an empty T. Writing mirrors this: a null or non-T value becomes [], a value with HasCreditors is
 * written whole, and otherwise only CommCreditorsWithoutVote goes out as an array.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Domain.CreditorMeetings.Member;
using System;
using System.Collections.Generic;

namespace OBVEVO.Domain.CreditorMeetings.Converters
{
    public class MemberArrayToSortedConverter<T> : JsonConverter where T : SortedMembers, new()
    {
        public override bool CanConvert(Type objectType)
        {
            return true;
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var c = serializer.Deserialize(reader) as JContainer;
            T values = new T();
            if (c != null && c.Type == JTokenType.Object)
            {
                var jObj = c as JObject;
                serializer.Populate(jObj.CreateReader(), values);
                return values;
            }
            if (c != null && c.Type == JTokenType.Array)
            {
                var jObj = c as JArray;
                // Array elements are read as CreditorMember, e.g. [{...},{...}] becomes a two-item
                // CommCreditorsWithoutVote, with the rest of T left as new T set it.
                var noVotes = new List<CreditorMember>();
                serializer.Populate(jObj.CreateReader(), noVotes);
                values.CommCreditorsWithoutVote = noVotes.ToArray();
            }
            return values;
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            var sorted = value as T;
            if (sorted == null)
            {
                serializer.Serialize(writer, new object[0]);
                return;
            }
            if (sorted.HasCreditors)
            {
                serializer.Serialize(writer, sorted);
                return;
            }
            serializer.Serialize(writer, sorted.CommCreditorsWithoutVote);
        }
    }
}
