/*
 * Builds text for one dynamic item row: personal rows go to another builder, while other rows get
 * the name, an optional start-price line and two appended suffixes.
 */
#nullable enable
using System;
using System.Linq;
using System.Text;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        static string? получить_текст_НДС(dynamic itemListRow)
        {
            if (itemListRow.is_personal)
                return получить_текст_наименования(itemListRow);
            var НДС = new StringBuilder();
            // A null or empty name returns an empty string, so neither the price nor the suffixes
            // appear.
            if ( !string.IsNullOrEmpty(itemListRow.name))
                НДС.Append(itemListRow.name);
            else
                return String.Empty;
            // The price line is skipped when item_sum is missing or renders as empty text.
            if ( !string.IsNullOrEmpty(itemListRow.item_sum?.ToString()) )
                НДС.AppendFormat(@"
Начальная цена {0}", FormatCurrency( ((double) itemListRow.item_sum) ));
            // The two suffix calls run only for non-personal rows that have a name.
            return НДС.ToString() + продан_ли_объект(itemListRow) + оставлен_ли_за_залоговым_кредитором(itemListRow);
        }
    }
}
