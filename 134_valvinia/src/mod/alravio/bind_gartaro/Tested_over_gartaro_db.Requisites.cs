/*
 * Helpers that turn loosely typed database rows and parsed JSON objects into plain values for the
 * partial class. GetRowValue and HasProperty read fields from dynamic rows by name, and IsTrue
 * reads a flag written as a boolean, a word or a number. собрать_реквизиты flattens a JSON
 * dictionary and an optional row into one map of trimmed strings. In that map the first value
 * written for a key is kept, so the order of its steps decides which source wins.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.CSharp.RuntimeBinder;
using qualavik.obledor;
using Npgsql;
using NpgsqlTypes;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro {
    public partial class Tested_over_gartaro_db : MarshalByRefObject, IМетоды, IDisposable, IМетоды_работы_с_фотографиями {
        /// <summary>
        /// Returns the first non-null, non-DBNull value among the given names, trying names in
        /// order. For dictionary rows each name is matched exactly first, then case-insensitively,
        /// so a row with key "INN" satisfies the name "inn".
        /// </summary>
        private static object GetRowValue(dynamic row, params string[] names) {
            if (row == null) {
                return null;
            }

            var expando = row as IDictionary<string, object>;
            if (expando != null) {
                foreach (var name in names) {
                    object val;
                    if (expando.TryGetValue(name, out val) && val != null && !(val is DBNull)) return val;
                    foreach (var k in expando.Keys) {
                        if (string.Equals(k, name, StringComparison.OrdinalIgnoreCase) &&
                            expando.TryGetValue(k, out val) && val != null && !(val is DBNull)) return val;
                    }
                }

                return null;
            }

            // Rows that are not string-keyed dictionaries get here. Any exception from the cast or
            // the lookup is swallowed, and the next name is tried.
            foreach (var name in names) {
                try {
                    object val = ((IDictionary<string, object>) row)[name];
                    if (val != null && !(val is DBNull)) return val;
                } catch {
                }
            }

            return null;
        }

        /// <summary>
        /// Null, DBNull and blank strings count as false.
        /// </summary>
        private static bool IsTrue(object value) {
            if (value == null || value is DBNull) {
                return false;
            }
            if (value is bool) {
                return (bool) value;
            }

            var s = Convert.ToString(value, CultureInfo.InvariantCulture)?.Trim();
            if (string.IsNullOrEmpty(s)) {
                return false;
            }

            if (string.Equals(s, "false", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(s, "no", StringComparison.OrdinalIgnoreCase) || s == "0") {
                return false;
            }

            // "-1" counts as true here. Numeric text not listed above falls through to the long
            // parse, so "2" is true and "abc" is false.
            if (string.Equals(s, "true", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(s, "yes", StringComparison.OrdinalIgnoreCase) || s == "1" || s == "-1") {
                return true;
            }

            bool b;
            if (bool.TryParse(s, out b)) {
                return b;
            }

            long n;
            return long.TryParse(s, NumberStyles.Integer, CultureInfo.InvariantCulture, out n) && n != 0L;
        }

        /// <summary>
        /// Dictionary lookups are case-sensitive. For other objects only a RuntimeBinderException
        /// means the property is absent; any other exception from the indexer propagates.
        /// </summary>
        private static bool HasProperty(dynamic expando, string propertyName) {
            if (expando == null) {
                return false;
            }

            var dict = expando as IDictionary<string, object>;
            if (dict != null) {
                return dict.ContainsKey(propertyName);
            }

            try {
                var unused = expando[propertyName];
                return true;
            } catch (RuntimeBinderException) {
                return false;
            }
        }

        /// <summary>
        /// Returns null rather than an empty map when nothing usable was found.
        /// </summary>
        private static System.Collections.Generic.Dictionary<string, object> собрать_реквизиты(System.Collections.Generic.IDictionary<string, object> json, dynamic row) {
            var реквизиты = new System.Collections.Generic.Dictionary<string, object>();

            // Copies a source key to a target key through put, so it never overwrites a key that
            // already exists.
            void alias(string from_key, string to_key) {
                object v;
                if (json != null && json.TryGetValue(from_key, out v)) put(to_key, v);
            }

            // Maps codes "0" through "7" to full legal-form names. Any other value is returned
            // trimmed, unchanged.
            string текст_опф(object form) {
                switch(System.Convert.ToString(form)?.Trim()) {
                    case "0": return "Акционерное общество";
                    case "1": return "Публичное акционерное общество";
                    case "2": return "Общество с ограниченной ответственностью";
                    case "3": return "Полное товарищество";
                    case "4": return "Товарищество на вере";
                    case "5": return "Крестьянское (фермерское) хозяйство";
                    case "6": return "Производственный кооператив";
                    case "7": return "Хозяйственное партнерство";
                    default: return System.Convert.ToString(form)?.Trim();
                }
            }

            // Skips null values, nested dictionaries, lists, text that is empty after trimming,
            // and keys already present, so the first writer wins. Values are stored as strings
            // from Convert.ToString, which formats numbers using the current culture.
            void put(string key, object value) {
                if (value == null || value is System.Collections.IDictionary || value is System.Collections.IList) return;
                var s = System.Convert.ToString(value)?.Trim();
                if (string.IsNullOrEmpty(s) || реквизиты.ContainsKey(key)) return;
                реквизиты[key] = s;
            }

            // Only non-generic IDictionary objects are read. The address text and the text of its
            // nested Region map go to the two given keys.
            void putFromAddress(dynamic addressObj, string textKey, string regionKey) {
                var map = addressObj as System.Collections.IDictionary;
                if (map == null) return;
                if (map.Contains("text")) put(textKey, map["text"]);
                var region = (map.Contains("Region")) ? map["Region"] : null;
                var regionMap = region as System.Collections.IDictionary;
                if (regionMap != null && regionMap.Contains("text")) put(regionKey, regionMap["text"]);
            }

            if (json != null) {
                // Raw keys go in first, so a key already named "площадь" in the JSON beats both
                // aliases below. When "area" and "SquareObject" are both present, "area" wins
                // because it comes first.
                foreach (var kv in json) put(kv.Key, kv.Value);

                alias("area", "площадь");
                alias("SquareObject", "площадь");
                alias("kadastr_number", "кадастровыйНомер");
                alias("KadastrNumber", "кадастровыйНомер");
                alias("marka", "марка");
                alias("model", "модель");
                alias("year", "годИзготовления");
                alias("identification_number", "VIN");
                alias("short_name", "сокращенноеНаименование");
                alias("proportion_portion", "доляУчастия");
                alias("inn", "ИНН");
                alias("capital_sum", "уставныйКапитал");
                alias("proportion_stock", "количествоАкций");
                alias("proportion_nominal", "номинальнаяСтоимость");
                alias("person_released_security", "лицоВыпустившееЦеннуюБумагу");
                alias("nominal", "номинальнаяВеличинаОбязательства");
                alias("total", "общееКоличество");

                object form;
                // Runs after the raw copy, so an explicit "организационноПравоваяФорма" key in the
                // JSON takes precedence over the decoded form.
                if (json.TryGetValue("form_incorporation", out form)) put("организационноПравоваяФорма", текст_опф(form));

                object storage;
                if (json.TryGetValue("storage_address", out storage)) putFromAddress(storage, "местоХранения", "регионХранения");

                // Comes after the storage address, so the credit institution fills "местоХранения"
                // only when the address had no usable text.
                alias("storage_credit_institution", "местоХранения");
            }

            // Uses row.made_year only when that property exists. Because "year" may already hold
            // the JSON value, the row value fills "year" only when the JSON had none.
            if (HasProperty(row, "made_year")) {
                put("годВыпуска", row.made_year);
                put("year", row.made_year);
            }

            return (реквизиты.Count > 0) ? реквизиты : null;
        }
    }
}
