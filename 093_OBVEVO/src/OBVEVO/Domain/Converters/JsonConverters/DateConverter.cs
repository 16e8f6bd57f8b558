/*
 * Reads dates from strings using the ru-RU culture, trying two day-first formats before a general
 * parse. It writes them back as "dd.MM.yyyy". Unparsable input yields the default of the target
 * type, and DateTime.MinValue is written as JSON null.
 */
using Newtonsoft.Json;
using System;
using System.Globalization;

namespace OBVEVO.Domain.Converters.JsonConverters {
	public class DateConverter : JsonConverter<DateTime?> {
		/// <summary>
		/// Left unassigned, so it is DateTimeStyles.None.
		/// </summary>
		protected DateTimeStyles _styles;
		protected string[] _incomingFormats = new[] { "dd.MM.yyyy", "dd.MM.yy" };
		protected string _outcomingFormat = "dd.MM.yyyy";
		protected IFormatProvider _formatProvider = new CultureInfo("ru-RU");

		public override DateTime? ReadJson(JsonReader reader, Type objectType, DateTime? existingValue, bool hasExistingValue,
			JsonSerializer serializer) {
			var str = reader.Value?.ToString();

			if(str == null)
				return (DateTime?)Activator.CreateInstance(objectType);

			// Both "05.03.2024" and "05.03.24" parse as 5 March 2024.
			if(DateTime.TryParseExact(str, _incomingFormats, _formatProvider, _styles, out var result))
				return result;

			// Fallback for other forms the ru-RU culture accepts, such as "2024-03-05".
			if(DateTime.TryParse(str, _formatProvider, _styles, out var res))
				return res;

			return (DateTime?)Activator.CreateInstance(objectType);
		}

		public override void WriteJson(JsonWriter writer, DateTime? value, JsonSerializer serializer) {
			if(value.GetType().Equals(typeof(DateTime))) {
				var writeData = (DateTime)value;
				// MinValue is written as null, matching the default that ReadJson produces for
				// unreadable input.
				if(writeData != DateTime.MinValue) {
					serializer.Serialize(writer, writeData.ToString(_outcomingFormat, _formatProvider));
				} else {
					serializer.Serialize(writer, null);
				}
			} else {
				serializer.Serialize(writer, null);
			}
		}
	}
}
