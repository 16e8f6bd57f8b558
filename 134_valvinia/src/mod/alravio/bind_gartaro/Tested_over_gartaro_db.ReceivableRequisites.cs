/*
 * Builds a dictionary of receivable details from a dynamic row, holding the debtor name, the INN
 * and an outstanding debt amount. Each value passes through the local put helper, which stores it
 * as trimmed text. The debt amount is computed from the row's sum fields, and the method returns
 * null when nothing was collected.
 */
using System;
using System.Collections.Generic;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
    public partial class Tested_over_gartaro_db
    {
        static Dictionary<string, object> собрать_реквизиты_дебиторки(dynamic row)
        {
            var реквизиты = new Dictionary<string, object>();

            void put(string key, object value)
            {
                // Nested collections are skipped, so only scalar values become text entries.
                if (value == null
                    || value is System.Collections.IDictionary
                    || value is System.Collections.IList)
                {
                    return;
                }

                var cml = Convert.ToString(value)?.Trim();
                // Blank text is ignored, and an existing key is never overwritten, so the first
                // put for a key wins.
                if (string.IsNullOrEmpty(cml) || реквизиты.ContainsKey(key))
                {
                    return;
                }

                реквизиты[key] = cml;
            }

            if (HasProperty(row, "debitorname"))
                put("дебитор", row.debitorname);
            if (HasProperty(row, "inn"))
            {
                put("ИНН", row.inn);
                put("inn", row.inn);
            }

            var сумма = default(decimal);
            bool продано = HasProperty(row, "item_sold") && IsTrue(row.item_sold);
            if (!продано)
            {
                // Unsold: summ minus each recovery field present; e.g. summ 1000, exactsumm 200,
                // sum_debited 100 gives 700.
                if (HasProperty(row, "summ") && row.summ != null && Convert.ToDecimal(row.summ) != 0)
                    сумма += Convert.ToDecimal(row.summ);
                if (HasProperty(row, "exactsumm") && row.exactsumm != null && Convert.ToDecimal(row.exactsumm) != 0)
                    сумма -= Convert.ToDecimal(row.exactsumm);
                if (HasProperty(row, "sum_debited") && row.sum_debited != null && Convert.ToDecimal(row.sum_debited) != 0)
                    сумма -= Convert.ToDecimal(row.sum_debited);
                if (HasProperty(row, "sum_exacted") && row.sum_exacted != null && Convert.ToDecimal(row.sum_exacted) != 0)
                    сумма -= Convert.ToDecimal(row.sum_exacted);
                if (HasProperty(row, "sum_repaid_debtor") && row.sum_repaid_debtor != null && Convert.ToDecimal(row.sum_repaid_debtor) != 0)
                    сумма -= Convert.ToDecimal(row.sum_repaid_debtor);
            }
            else
            {
                // Sold: summ alone is used, and a missing or null summ leaves the amount at 0.
                if (HasProperty(row, "summ") && row.summ != null)
                    сумма = Convert.ToDecimal(row.summ);
            }

            // A zero amount is omitted; "0.##" prints 1500.50 as "1500.5".
            if (сумма != 0m)
                put("суммаЗадолженности", сумма.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture));

            // Callers get null rather than an empty dictionary.
            return реквизиты.Count > 0 ? реквизиты : null;
        }
    }
}
