/*
 * Builds a one-line description of a trading item row from its dynamic fields: personal rows use
 * the separate name-text builder, others get the name plus, when a sum is present, the formatted
 * sum and a currency.
 */
namespace valvinia.retp
{
    using System;
    using System.Linq;
    using System.Text;

    /// <summary>
    /// КМ_для_торгов.
    /// </summary>
    public partial class КМ_для_торгов
    {
        /// <summary>
        /// Получить текст по наименованию суммы и валюты.
        /// </summary>
        /// <param name="itemListRow">Строка перечня возможных наименований предмета торгов.</param>
        private static string получить_текст_наименования_суммы_валюты(dynamic itemListRow)
        {
            if (itemListRow.is_personal)
            {
                return (string)получить_текст_наименования(itemListRow);
            }
            else
            {
                var s_b = new StringBuilder();
                if (!string.IsNullOrEmpty(itemListRow.name))
                {
                    s_b.Append(itemListRow.name);
                }
                else
                {
                    // A missing name gives an empty string even when a sum is set.
                    return string.Empty;
                }
                // A null or empty sum skips both the sum and currency parts.
                if (!string.IsNullOrEmpty(Convert.ToString(itemListRow.item_sum)))
                {
                    var sum = (double)itemListRow.item_sum;
                    s_b.AppendFormat(", сумма: {0}", FormatCurrency(in sum));
                    // An empty currency, or "рубль" in any letter case, prints as рубль; name
                    // "Лот", sum 100, no currency gives "Лот, сумма: …, валюта: рубль".
                    if (!string.IsNullOrEmpty(itemListRow.valuta) && itemListRow.valuta.ToLower() != "рубль")
                    {
                        s_b.AppendFormat(", валюта: {0}", itemListRow.valuta);
                    }
                    else
                    {
                        s_b.Append(", валюта: рубль");
                    }
                }
                return s_b.ToString();
            }
        }
    }
}
