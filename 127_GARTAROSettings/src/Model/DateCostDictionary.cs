/*
 * Looks up the cost pair in effect on a date, from pairs keyed by the date each took effect.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GARTARO.Settings.Model
{
	public class DateCostDictionary
	{
		private readonly Dictionary<DateTime, ElrolorPairCost> _dictionary;

		public DateCostDictionary(Dictionary<DateTime, ElrolorPairCost> dictionary) {
			_dictionary = dictionary;
		}

		public DateCostDictionary(Dictionary<string, ElrolorPairCost> dictionary) : this(ConvertDictionary(dictionary)) {
		}

		/// <summary>
		/// Returns the first entry, enumerated newest first, dated on or before the given date.
		/// With the defaults, 15.05.2022 gives 902.51/451.25, and a date before every key falls
		/// back to the first entry.
		/// </summary>
		public ElrolorPairCost this[DateTime date] => _dictionary?.FirstOrDefault(k => date >= k.Key).Value ?? _dictionary?.FirstOrDefault().Value;

		private static Dictionary<DateTime, ElrolorPairCost> ConvertDictionary(Dictionary<string, ElrolorPairCost> dictionary) {
			if (dictionary == null) return null;

			return dictionary
				.Select(t => {
					// A key that fails to parse becomes DateTime.MinValue, and two such keys
					// collide so ToDictionary throws.
					DateTime.TryParseExact(t.Key, "dd.MM.yyyy", new System.Globalization.CultureInfo("ru-RU"), System.Globalization.DateTimeStyles.None, out var res);
					return new KeyValuePair<DateTime, ElrolorPairCost>(res, t.Value);
				})
				.OrderByDescending(t => t.Key)
				.ToDictionary(t => t.Key, t => t.Value);
		}


	}
}
