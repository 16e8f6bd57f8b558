/*
 * Builds a one-line description of an item row: personal rows defer to
 * получить_текст_наименования, while other rows join the name, year and quantity and then add the
 * suffixes from продан_ли_объект and оставлен_ли_за_залоговым_кредитором.
 */
using System.Text;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        private static string получить_текст_наименования_года_количества(dynamic itemListRow)
        {
            StringBuilder name = new StringBuilder();
            if (itemListRow.is_personal)
            {
                // Returning here means personal rows never get the sold or creditor suffixes.
                return получить_текст_наименования(itemListRow);
            }
            else
            {
                if (!string.IsNullOrEmpty(itemListRow.name))
                {
                    name.Append(itemListRow.name);
                }
                else
                {
                    // With no name, the year and quantity are dropped too.
                    return string.Empty;
                }

                // The null check comes before ToString because calling ToString on a null dynamic
                // value would throw.
                if(itemListRow.made_year != null && !string.IsNullOrEmpty(itemListRow.made_year.ToString()))
                {
                    name.AppendFormat(", год выпуска: {0}", itemListRow.made_year.ToString());
                }

                if(itemListRow.quantity != null && !string.IsNullOrEmpty(itemListRow.quantity.ToString()))
                {
                    name.AppendFormat(", количество: {0}", itemListRow.quantity.ToString());
                    // The unit is added only after a quantity; name "Трактор", year 2010, quantity
                    // 1 and unit "шт" give "Трактор, год выпуска: 2010, количество: 1 шт".
                    if(!string.IsNullOrEmpty(itemListRow.valuta))
                    {
                        name.Append(" " + itemListRow.valuta);
                    }
                }                
            }
            return name.ToString() + продан_ли_объект(itemListRow) + оставлен_ли_за_залоговым_кредитором(itemListRow);
        }
    }
}
