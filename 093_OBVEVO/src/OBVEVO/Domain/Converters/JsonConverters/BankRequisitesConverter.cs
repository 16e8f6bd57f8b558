/*
 * Converts a JSON object into one of two bank-requisites subtypes, chosen by its "is_structured"
 * flag. The chosen instance is then populated from the same object. Writing hands the value to the
 * serializer as is.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Domain.Search;
using System;
using System.Globalization;

namespace OBVEVO.Domain.Converters.JsonConverters {
	public class BankRequisitesConverter : JsonConverter<BankRequisites> {
		protected DateTimeStyles _styles;
		protected string[] _incomingFormats = new[] { "dd.MM.yyyy", "dd.MM.yy" };
		protected string _outcomingFormat = "dd.MM.yyyy";
		protected IFormatProvider _formatProvider = new CultureInfo("ru-RU");

		public override BankRequisites? ReadJson(JsonReader reader, Type objectType, BankRequisites? existingValue, bool hasExistingValue, JsonSerializer serializer) {
			// A JSON null becomes a null requisites value.
			if(reader.TokenType == JsonToken.Null)
				return null;

			if(reader.TokenType == JsonToken.StartObject) {
				// Loads the whole object first, so the flag can be read before any subtype exists.
				JObject obj = JObject.Load(reader);

				// Only the "is_structured" flag picks the subtype; the remaining fields are then
				// read into the returned object.
				if(obj != null && obj.ContainsKey("is_structured")) {
					// If the flag holds JSON null, this cast throws instead of falling through to
					// null.
					var isStructured = (bool)obj["is_structured"];
					BankRequisites result = isStructured ? (BankRequisites)new BankStructured() : new BankNonStructured();
					serializer.Populate(obj.CreateReader(), result);
					return result;
				}
			}

			// Non-object tokens and objects without the flag both end here and yield null.
			return null;
		}

		public override void WriteJson(JsonWriter writer, BankRequisites? value, JsonSerializer serializer) {
			serializer.Serialize(writer, value);
		}
	}
}
