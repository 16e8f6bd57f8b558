/*
 * Builds a one-line text description of an item-list row. The parent group GUID picks one of two
 * formats. One format is the name only. The other is the name followed by inventory number, year
 * of manufacture, and quantity with its valuta. Personal rows use получить_текст_наименования
 * instead, and so do rows with no parent group, rows whose group matches none of the listed system
 * groups, and rows whose chosen format produces an empty string.
 */
using System;
using Npgsql;
using System.Data;
using System.Text;
using valvinia.retp.item_groups;

namespace valvinia.retp
{
    public partial class КМ_для_торгов
    {
        /// <summary>
        /// Fields are read from a dynamic row, so a member the row lacks is only detected when the
        /// code runs, not when it compiles.
        /// </summary>
        private static string получить_текст_пользовательской_группы(dynamic itemListRow)
        {
            // Personal rows skip group-based formatting entirely.
            if (itemListRow.is_personal)
            {
                return получить_текст_наименования(itemListRow);
            }

            StringBuilder sb = new StringBuilder();

            // A null parent group means no format is chosen and control goes straight to the
            // shared fallback at the end.
            var itemGroup = itemListRow.parent_group_id;
            if (itemGroup != null)
            {
                // Resources and FloatingOthers use the same detailed format as the OS branch
                // below. Example: name "Станок", inventory number "123", made_year 2010, quantity
                // 2, valuta "шт" gives "Станок, инвентарный номер: 123, год выпуска: 2010,
                // количество: 2 шт".
                if (
                    (itemGroup == SystemItemGroups.Resources.GetGuid())
                    ||
                    (itemGroup == SystemItemGroups.FloatingOthers.GetGuid())
                )
                {
                    if (!String.IsNullOrEmpty(itemListRow.name))
                    {
                        sb.Append(itemListRow.name);
                    }

                    if (!String.IsNullOrEmpty(itemListRow.inventory_number))
                    {
                        sb.AppendFormat(", инвентарный номер: {0}", itemListRow.inventory_number);
                    }

                    // made_year is checked for null before ToString, because calling it on null
                    // would throw. A value that prints as empty is also skipped.
                    if (itemListRow.made_year != null && !String.IsNullOrEmpty(itemListRow.made_year.ToString()))
                    {
                        sb.AppendFormat(", год выпуска: {0}", itemListRow.made_year.ToString());
                    }

                    if (itemListRow.quantity != null && !String.IsNullOrEmpty(itemListRow.quantity.ToString()))
                    {
                        sb.AppendFormat(", количество: {0}", itemListRow.quantity.ToString());

                        // valuta is written only inside the quantity block, so it never appears
                        // without a quantity.
                        if (!String.IsNullOrEmpty(itemListRow.valuta))
                        {
                            // The check holds here because the quantity text was just appended, so
                            // a space always separates the quantity from the valuta.
                            if (sb.Length > 0)
                            {
                                sb.Append(" ");
                            }

                            sb.Append(itemListRow.valuta);
                        }
                    }
                }
                else if (itemGroup == SystemItemGroups.ShortInvestments.GetGuid())
                {
                    if (!String.IsNullOrEmpty(itemListRow.name))
                    {
                        sb.Append(itemListRow.name);
                    }
                }
                else if (
                    (itemGroup == SystemItemGroups.OS.GetGuid())
                    ||
                    (itemGroup == SystemItemGroups.IncomplConstr.GetGuid())
                    ||
                    (itemGroup == SystemItemGroups.ExtrafloatingOthers.GetGuid())
                )
                {
                    if (!String.IsNullOrEmpty(itemListRow.name))
                    {
                        sb.Append(itemListRow.name);
                    }

                    if (!String.IsNullOrEmpty(itemListRow.inventory_number))
                    {
                        sb.AppendFormat(", инвентарный номер: {0}", itemListRow.inventory_number);
                    }

                    if (itemListRow.made_year != null && !String.IsNullOrEmpty(itemListRow.made_year.ToString()))
                    {
                        sb.AppendFormat(", год выпуска: {0}", itemListRow.made_year.ToString());
                    }

                    if (itemListRow.quantity != null && !String.IsNullOrEmpty(itemListRow.quantity.ToString()))
                    {
                        sb.AppendFormat(", количество: {0}", itemListRow.quantity.ToString());

                        if (!String.IsNullOrEmpty(itemListRow.valuta))
                        {
                            if (sb.Length > 0)
                            {
                                sb.Append(" ");
                            }

                            sb.Append(itemListRow.valuta);
                        }
                    }
                }
                else if (
                    (itemGroup == SystemItemGroups.IntangibleAssets.GetGuid())
                    ||
                    (itemGroup == SystemItemGroups.LongInvestments.GetGuid())
                )
                {
                    if (!String.IsNullOrEmpty(itemListRow.name))
                    {
                        sb.Append(itemListRow.name);
                    }
                }

                // An empty builder means either no group matched or every field in the matched
                // format was empty. Either way, control falls through to the fallback.
                if (sb.Length > 0)
                {
                    return sb.ToString();
                }
            }

            // Shared fallback for rows with no parent group, an unmatched group, or empty
            // group-based text.
            return получить_текст_наименования(itemListRow);
        }
    }
}
