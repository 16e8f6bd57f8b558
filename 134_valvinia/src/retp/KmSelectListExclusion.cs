/*
 * Decides whether a row of an item list or a debtor-debt list should be dropped from a selection.
 * Rows are read dynamically: GetProperty handles string-keyed dictionaries, matching keys exactly
 * and then ignoring case, and reads other dynamic objects through an indexer, while GetJson reads
 * an optional plain dictionary by exact key. Field values pass through tolerant converters
 * (IsTrue, ToDecimal, IsExcludedGroup, IsExcludedReceivableStatus) that treat null and DBNull as
 * not set. The class keeps no state, and each check returns true at its first matching rule.
 */
using System;
using System.Collections.Generic;

using Microsoft.CSharp.RuntimeBinder;
using valvinia.retp.item_groups;

namespace valvinia.retp
{
    public static class KmSelectListExclusion
    {
        // Исключаются объекты групп: Денежные средства, Денежные средства2, НДС,
        // а также объекты с признаками исключения, продажи, залогодержателя или списания.
        public static bool ShouldExcludeItemListRow(dynamic row, IDictionary<string, object> json)
        {
            // The row's own group is checked first, and a match skips every later check.
            if (IsExcludedGroup(GetProperty(row, "group_id")))
            {
                return true;
            }

            if (IsTrue(GetProperty(row, "item_exclude"))
                || IsTrue(GetProperty(row, "item_sold"))
                || IsTrue(GetProperty(row, "owned_by_mortgagee"))
                || IsTrue(GetProperty(row, "is_write_off")))
            {
                return true;
            }

            // Дополнительно проверяются поля json-обёртки
            if (json != null)
            {
                // Each GetJson call returns the first alias whose value is not null, so an
                // "item_exclude" of "false" hides a true "object_not_in_KM" under the same call.
                if (IsTrue(GetJson(json, "item_exclude", "object_not_in_KM", "not_included"))
                    || IsTrue(GetJson(json, "item_sold", "object_is_sale"))
                    || IsTrue(GetJson(json, "owned_by_mortgagee"))
                    || IsTrue(GetJson(json, "is_write_off"))
                    || IsTrue(GetJson(json, "isSalePaid", "is_sale_paid")))
                {
                    return true;
                }

                if (IsExcludedReceivableStatus(GetJson(json, "accounts_receivable_status")))
                {
                    return true;
                }

                // The wrapper's group may be a Guid, a GUID string or a group name;
                // IsExcludedGroup accepts all three.
                if (IsExcludedGroup(GetJson(json, "group", "groupId", "group_id")))
                {
                    return true;
                }
            }

            return false;
        }

        // Исключаются задолженности с признаками исключения, продажи, оплаты продажи,
        // залогодержателя, с исключаемым статусом (debtstatus / DebtStatus)
        // или с нулевым остатком задолженности.
        public static bool ShouldExcludeDebtorsDebtRow(dynamic row)
        {
            // The zero-balance test runs last and is reached only when no flag or status has
            // already excluded the row.
            return IsTrue(GetProperty(row, "item_exclude"))
                || IsTrue(GetProperty(row, "item_sold"))
                || IsTrue(GetProperty(row, "not_included"))
                || IsTrue(GetProperty(row, "is_sale_paid"))
                || IsTrue(GetProperty(row, "owned_by_mortgagee"))
                || IsExcludedReceivableStatus(GetProperty(row, "debtstatus", "DebtStatus"))
                || HasZeroCurrentReceivableSum(row);
        }

        static bool HasProperty(dynamic expando, string propertyName)
        {
            object value;
            return TryGetProperty(expando, propertyName, out value);
        }

        /// <summary>
        /// Unlike GetJson, the first name that exists is returned even when its value is null, so
        /// later aliases are then never tried.
        /// </summary>
        static object GetProperty(dynamic expando, params string[] propertyNames)
        {
            object value = null;
            foreach (var name in propertyNames)
            {
                if (!HasProperty(expando, name))
                {
                    continue;
                }

                TryGetProperty(expando, name, out value);
                return value;
            }

            return null;
        }

        /// <summary>
        /// Returns false for a null target or a name the target does not have; for a dictionary,
        /// value is left null on failure.
        /// </summary>
        static bool TryGetProperty(dynamic expando, string propertyName, out object value)
        {
            value = null;
            if (expando == null)
            {
                return false;
            }

            // ExpandoObject rows implement this interface, so they are looked up here rather than
            // through dynamic binding.
            if (expando is IDictionary<string, object> dictionary)
            {
                if (dictionary.TryGetValue(propertyName, out value))
                {
                    return true;
                }

                // Case-insensitive fallback, so "Summ" finds a "summ" key; if several keys differ
                // only by case, the first one enumerated wins.
                foreach (var key in dictionary.Keys)
                {
                    if (string.Equals(key, propertyName, StringComparison.OrdinalIgnoreCase) && dictionary.TryGetValue(key, out value))
                    {
                        return true;
                    }
                }

                return false;
            }

            // Only a binder failure counts as a missing member; any other exception from the
            // indexer propagates to the caller.
            try
            {
                value = expando[propertyName];
                return true;
            }
            catch (RuntimeBinderException)
            {
                return false;
            }
        }

        static bool IsExcludedGroup(object value)
        {
            if (value == null || value is DBNull)
            {
                return false;
            }

            // A Guid matches the two cash-asset system groups, the personal cash group or the VAT
            // group.
            if (value is Guid guid)
            {
                return guid == SystemItemGroups.CashAssets.GetGuid()
                    || guid == SystemItemGroups.CashAssets2.GetGuid()
                    || guid == SystemPersonalItemGroups.Cash.GetGuid()
                    || guid == SystemItemGroups.NDS.GetGuid();
            }

            var text = Convert.ToString(value)?.Trim();
            if (string.IsNullOrEmpty(text))
            {
                return false;
            }

            // Trimmed GUID text, with or without braces, is parsed and rechecked as a Guid, so it
            // never falls through to name matching.
            if (Guid.TryParse(text, out var parsedGuid))
            {
                return IsExcludedGroup(parsedGuid);
            }

            // The two cash names must match whole, ignoring case, while "НДС" matches anywhere in
            // the text.
            return string.Equals(text, "Денежные средства", StringComparison.OrdinalIgnoreCase)
                || string.Equals(text, "Денежные средства2", StringComparison.OrdinalIgnoreCase)
                || text.IndexOf("НДС", StringComparison.OrdinalIgnoreCase) >= 0;
        }

        static bool IsExcludedReceivableStatus(object value)
        {
            if (value == null || value is DBNull)
            {
                return false;
            }

            int code;
            // Enum values are reduced to their underlying integer; other values must be plain
            // invariant integer text, so "2" gives 2 but "2.0" returns false.
            if (value is Enum)
            {
                code = Convert.ToInt32(value);
            }
            else if (!int.TryParse(Convert.ToString(value), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out code))
            {
                return false;
            }

            // Only codes 1 to 4 exclude; 0, 5 and negative codes keep the row.
            return code == 1 || code == 2 || code == 3 || code == 4;
        }

        /// <summary>
        /// A sold row never counts as a zero balance here.
        /// </summary>
        static bool HasZeroCurrentReceivableSum(dynamic row)
        {
            if (IsTrue(GetProperty(row, "item_sold")))
            {
                return false;
            }

            // Remaining = summ − exactsumm − sum_debited − sum_exacted − sum_repaid_debtor; for
            // 1000, 400, 0, 0 and 600 it is 0, so the row is excluded, as is any negative result.
            // Missing fields count as 0, so a row without summ also gives 0.
            decimal paymentSum = 0;
            paymentSum += ToDecimal(GetProperty(row, "summ", "Summ"));
            paymentSum -= ToDecimal(GetProperty(row, "exactsumm", "ExactSumm"));
            paymentSum -= ToDecimal(GetProperty(row, "sum_debited"));
            paymentSum -= ToDecimal(GetProperty(row, "sum_exacted"));
            paymentSum -= ToDecimal(GetProperty(row, "sum_repaid_debtor"));

            return paymentSum <= 0;
        }

        static decimal ToDecimal(object value)
        {
            if (value == null || value is DBNull)
            {
                return 0;
            }

            if (value is decimal d)
            {
                return d;
            }

            // Non-string convertibles are converted directly, so true becomes 1 and a double 12.5
            // becomes 12.5.
            if (value is IConvertible && !(value is string))
            {
                return Convert.ToDecimal(value, System.Globalization.CultureInfo.InvariantCulture);
            }

            var text = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
            // Strings are parsed with NumberStyles.Any in the invariant culture, so "1,234.50"
            // gives 1234.50; unparsable text gives 0.
            if (decimal.TryParse(text, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out d))
            {
                return d;
            }

            return 0;
        }

        /// <summary>
        /// Keys must match exactly, and aliases holding null or DBNull are skipped in favour of the
        /// next one.
        /// </summary>
        static object GetJson(IDictionary<string, object> json, params string[] keys)
        {
            foreach (var key in keys)
            {
                if (json.TryGetValue(key, out var value) && value != null && !(value is DBNull))
                {
                    return value;
                }
            }

            return null;
        }

        static bool IsTrue(object value)
        {
            if (value == null || value is DBNull)
            {
                return false;
            }

            if (value is bool b)
            {
                return b;
            }

            // Non-bool values are compared as trimmed invariant text, so a double 1.0 becomes "1"
            // and counts as true.
            var text = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)?.Trim();
            if (string.IsNullOrEmpty(text))
            {
                return false;
            }

            if (string.Equals(text, "false", StringComparison.OrdinalIgnoreCase)
                || string.Equals(text, "no", StringComparison.OrdinalIgnoreCase)
                || text == "0")
            {
                return false;
            }

            if (string.Equals(text, "true", StringComparison.OrdinalIgnoreCase)
                || string.Equals(text, "yes", StringComparison.OrdinalIgnoreCase)
                || text == "1" || text == "-1")
            {
                return true;
            }

            if (bool.TryParse(text, out var parsed))
            {
                return parsed;
            }

            // Any other integer text is true when it is nonzero, so "2" is true; text such as
            // "1.5" or "abc" is false.
            return long.TryParse(text, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, out var n) && n != 0;
        }
    }
}
