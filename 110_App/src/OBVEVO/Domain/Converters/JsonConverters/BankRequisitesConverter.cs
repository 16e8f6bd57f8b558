/*
 * Reads bank requisites JSON into one of two concrete types, chosen by the boolean "is_structured"
 * key. The rest of the object is then filled in by the serializer. Writing hands the value back to
 * the serializer unchanged.
 */
namespace OBVEVO.Domain.Converters.JsonConverters
{
	using System;

	using Newtonsoft.Json;
	using Newtonsoft.Json.Linq;

	using OBVEVO.Domain.Search;

	//--------------------------------------------------------------------------
	public class BankRequisitesConverter : JsonConverter<BankRequisites>
	{
		protected System.Globalization.DateTimeStyles _styles;

		//
		protected string[] _incomingFormats = new[]
			{
				"dd.MM.yyyy"
				, "dd.MM.yy"
			};

		//
		protected string _outcomingFormat = "dd.MM.yyyy";

		//
		protected System.IFormatProvider _formatProvider = new System.Globalization.CultureInfo("ru-RU");
		
		//----------------------------------------------------------------------
		/// <summary>
		/// Детектор типа объекта банковских реквизитов.
		/// </summary>
		/// <param name="reader"></param>
		/// <param name="objectType"></param>
		/// <param name="existingValue"></param>
		/// <param name="hasExistingValue"></param>
		/// <param name="serializer"></param>
		/// <returns></returns>
		public override BankRequisites ReadJson(
			JsonReader reader,
			Type objectType,
			BankRequisites existingValue,
			bool hasExistingValue,
			JsonSerializer serializer)
		{
			// A JSON null token maps straight to a null result.
			if (reader.TokenType == JsonToken.Null)
			{
				return null;
			}
			else if (reader.TokenType == JsonToken.StartObject)
			{
				// Loading the whole object moves the reader past its closing brace, which the
				// converter contract expects. Keeping the object in memory lets the discriminator
				// be read before the target type is known.
				var jObj = JObject.Load(reader);
				if (jObj != null && jObj.ContainsKey("is_structured"))
				{
					// The other keys of the loaded object are read into the chosen type.
					BankRequisites result = (bool)jObj["is_structured"] ? (BankRequisites)new BankStructured() : new BankNonStructured();
					serializer.Populate(jObj.CreateReader(), result);
					return result;
				}
			}
			// Arrays, strings, numbers and objects without "is_structured", such as {"bik":"1"},
			// all end here as null.
			return null;
		}

		//----------------------------------------------------------------------
		public override void WriteJson(JsonWriter writer, BankRequisites value, JsonSerializer serializer)
		{
			// No key of its own is added here; the output is whatever the serializer produces for
			// the runtime object.
			serializer.Serialize(writer, value);
		}
	}
}
