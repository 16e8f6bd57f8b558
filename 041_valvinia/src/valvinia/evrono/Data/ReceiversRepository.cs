/*
 * Supplies the list of receivers (banks) for a selection widget, either from a built-in list or
 * converted from supplied bank records, and narrows that list by a search string. The built-in
 * list drops entries marked as test unless test mode is on. Test mode is read from the host's
 * settings first and from local configuration second. GetReceivers chains these steps: read the
 * mode, build the list, then filter it. FilterByQuery replaces the results list on the object
 * passed in rather than building a new object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using valvinia.evrono.Models;
using valvinia.mod.evrono;

namespace valvinia.evrono.Data
{
    public static class ReceiversRepository
    {
        /// <summary>
        /// Setting key read by IsTestMode. Its value goes through IsTruthy, so only true, 1 or yes
        /// (any case, surrounding spaces ignored) include the test entries.
        /// </summary>
        public const string TestModeSettingKey = "valvinia.mod.evrono.select2-banks.test-mode";

        public static bool IsTestMode(IMethod pau)
        {
            return IsTruthy(GetSetting(pau, TestModeSettingKey));
        }

        /// <summary>
        /// Получение списка получателей (банков) с фильтром по строке поиска
        /// </summary>
        public static JSONServiceReceiver GetReceivers(IMethod pau, string query = null)
        {
            return FilterByQuery(GetDefaultReceivers(IsTestMode(pau)), query);
        }

        public static JSONServiceReceiver FilterByQuery(JSONServiceReceiver receivers, string query)
        {
            // Nothing to filter here. A null object becomes an empty result, while a blank query
            // or a missing list returns the input untouched, so a blank query yields the full
            // list.
            if (receivers?.results == null || string.IsNullOrWhiteSpace(query))
            {
                JSONServiceReceiver result = receivers;
                if (receivers == null)
                {
                    result = new JSONServiceReceiver();
                    result.results = new List<ResultReceiver>();
                }
                return result;
            }

            // Trimmed once so every item is matched against the same text; for example, a query of
            // "  банк " matches on "банк". Null items are dropped by the filter below.
            string q = query.Trim();
            receivers.results = receivers.results
                .Where(r => r != null && MatchesQuery(r, q))
                .ToList();
            return receivers;
        }

        /// <summary>
        /// Display text is checked first. The data fields are tried only when the text does not
        /// match, and a missing data object means no match.
        /// </summary>
        private static bool MatchesQuery(ResultReceiver item, string q)
        {
            if (ContainsIgnoreCase(item.text, q))
            {
                return true;
            }
            if (item.data == null)
            {
                return false;
            }
            return ContainsIgnoreCase(item.data.наименование, q)
                || ContainsIgnoreCase(item.data.ИНН, q)
                || ContainsIgnoreCase(item.data.тип, q);
        }

        private static bool ContainsIgnoreCase(string source, string value)
        {
            // Null or empty sources never match. The ordinal case-insensitive search means a query
            // of "кисло" finds "КислоБанк".
            return !string.IsNullOrEmpty(source) && source.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        public static JSONServiceReceiver GetDefaultReceivers(bool isTestMode)
        {
            var receivers = new List<ResultReceiver>
            {
                new ResultReceiver
                {
                    id = 1,
                    text = "банк ПАО Совкомбанк",
                    data = new ReceiverData { тип = "банк", ИНН = "4401116480", наименование = "ПАО Совкомбанк" }
                },
                new ResultReceiver
                {
                    id = 2,
                    text = "банк ПАО Совкомбанк тест",
                    data = new ReceiverData { тип = "банк", ИНН = "4401116480", наименование = "ПАО Совкомбанк", тест = "true" }
                },
                new ResultReceiver
                {
                    id = 3,
                    text = "банк КислоБанк",
                    data = new ReceiverData { тип = "банк", ИНН = "2058371711", наименование = "Кислобанк", тест = "true" }
                },
                new ResultReceiver
                {
                    id = 4,
                    text = "банк ПАО Мок СКБ",
                    data = new ReceiverData { тип = "банк", ИНН = "3633602488", наименование = "Мок СКБ", тест = "true" }
                }
            };

            // Outside test mode, entries whose тест is exactly the string "true" are removed,
            // which leaves only the entry with id 1. Remaining ids are not renumbered.
            if (!isTestMode)
            {
                receivers.RemoveAll(r => r.data.тест == "true");
            }

            return new JSONServiceReceiver { results = receivers };
        }

        public static JSONServiceReceiver FromPauBanks(IEnumerable<EVRONOBank> banks)
        {
            var receivers = new List<ResultReceiver>();
            if (banks == null)
            {
                return new JSONServiceReceiver { results = receivers };
            }

            // Ids start at 1 and rise only for banks that pass the filter, so skipped null or
            // unnamed banks leave no gaps. For example, three inputs with the second unnamed give
            // ids 1 and 2.
            int id = 1;
            foreach (EVRONOBank bank in banks.Where(b => b != null && !string.IsNullOrWhiteSpace(b.наименование)))
            {
                string name = bank.наименование.Trim();
                // A blank ИНН is stored as an empty string. тест is "true" only for test banks and
                // null otherwise, matching the marker GetDefaultReceivers removes outside test
                // mode.
                receivers.Add(new ResultReceiver
                {
                    id = id++,
                    text = FormatBankText(name),
                    data = new ReceiverData
                    {
                        тип = "банк",
                        ИНН = string.IsNullOrWhiteSpace(bank.ИНН) ? "" : bank.ИНН.Trim(),
                        наименование = name,
                        тест = bank.тест ? "true" : null
                    }
                });
            }

            return new JSONServiceReceiver { results = receivers };
        }

        /// <summary>
        /// Adds the prefix "банк " unless the trimmed name already starts with that word in any
        /// case. For example, "Север" becomes "банк Север", while "Банк Север" is returned
        /// unchanged. A blank name is returned as given.
        /// </summary>
        private static string FormatBankText(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
            {
                return name;
            }
            name = name.Trim();
            if (name.StartsWith("банк", StringComparison.OrdinalIgnoreCase))
            {
                return name;
            }
            return "банк " + name;
        }

        private static bool IsTruthy(string value)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return false;
            }
            value = value.Trim();
            return value.Equals("TRUE", StringComparison.OrdinalIgnoreCase)
                || value.Equals("1", StringComparison.OrdinalIgnoreCase)
                || value.Equals("YES", StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Host settings take precedence. Only when pau is null, has no settings or lacks the key
        /// does the lookup fall back to local configuration.
        /// </summary>
        internal static string GetSetting(IMethod pau, string key)
        {
            string value;
            if (pau?.AppSettings != null && pau.AppSettings.TryGetValue(key, out value))
            {
                return value;
            }
            return LocalConfigurationManager.AppSettings[key];
        }
    }
}
