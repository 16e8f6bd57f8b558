/*
 * Builds the display text for a lot of shares or a stake from a dynamic item. Items that are not
 * personal return their name unchanged. Otherwise the name parts are gathered into a list, from
 * the incorporation-form text and from the json's "name" and "short_name". Labelled attributes go
 * into a dictionary that получить_текст_из_словаря merges with the name parts joined by ", ". The
 * strings from продан_ли_объект and оставлен_ли_за_залоговым_кредитором are then appended, and a
 * doubled final period is trimmed.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        /// <summary>
        /// isShortDesc cuts the attribute set down to the stake share and INN.
        /// </summary>
        private static string получить_текст_для_акций(dynamic item, bool isShortDesc = false)
        {
            // Non-personal items never read json, so the list and dictionary below are not built
            // for them.
            if(!item.is_personal)
            {
                return item.name;
            }

            List<string> name = new List<string>();
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // Each label below is added at most once per call, so Add never meets a duplicate key.
            Dictionary<string, string> all = new Dictionary<string, string>();//текст для всех типов акций

            //название и полное название
            string full_name = получить_текст_безопасно(GetFormIncorporationText(item));
            // The incorporation-form text, when present, always comes first among the name parts.
            if (!string.IsNullOrEmpty(full_name))
            {
                name.Add(full_name);
            }

            // json may arrive either as a JSON string or as an already parsed dictionary.
            if (item.json != null)
            {
                Dictionary<string, object> data;

                //предварительно преобразуем в словарь
                if (item.json is string)
                {
                    data = (Dictionary<string, object>) serializer.Deserialize<Dictionary<string, object>>(item.json);
                }
                else
                {
                    data = (Dictionary<string, object>) item.json;
                }


                if (data != null)
                {
                    // These placeholders are plain objects, so a missing key leaves them failing
                    // every later "is string" test and the field is skipped.
                    object fullname = new object();
                    object shortname = new object();

                    if (data.ContainsKey("name"))
                    {
                        data.TryGetValue("name", out fullname);
                    }
                    if (data.ContainsKey("short_name"))
                    {
                        data.TryGetValue("short_name", out shortname);
                    }

                    //атрибуты (выводим только для организаций)
                    object inn = new object();
                    object address = new object();

                    if (data.ContainsKey("inn"))
                    {
                        data.TryGetValue("inn", out inn);
                    }
                    if (data.ContainsKey("address"))
                    {
                        data.TryGetValue("address", out address);
                    }


                    object addressstr = new object();//нас. пункт

                    // Only the nested "text" of a dictionary-shaped address is used; an address
                    // given in any other shape is ignored.
                    if (address is Dictionary<string, object>)
                    {
                        Dictionary<string, object> data_address = address as Dictionary<string, object>;

                        if (data_address.ContainsKey("text"))
                        {
                            data_address.TryGetValue("text", out addressstr);
                        }
                    }

                    // Capital and proportion values count only when they are strings, so numeric
                    // JSON values are dropped.
                    object capital_sum = new object();
                    object proportion_portion = new object();
                    object proportion_nominal = new object();
                    object proportion_stock = new object();

                    if (data.ContainsKey("capital_sum"))
                    {
                        data.TryGetValue("capital_sum", out capital_sum);
                    }
                    if (data.ContainsKey("proportion_portion"))
                    {
                        data.TryGetValue("proportion_portion", out proportion_portion);
                    }
                    if (data.ContainsKey("proportion_nominal"))
                    {
                        data.TryGetValue("proportion_nominal", out proportion_nominal);
                    }
                    if (data.ContainsKey("proportion_stock"))
                    {
                        data.TryGetValue("proportion_stock", out proportion_stock);
                    }


                    string prefnametxt = string.Empty;
                    string fullnametxt = string.Empty;

                    // "name" feeds prefnametxt and "short_name" feeds fullnametxt.
                    if (fullname is string)
                    {
                        prefnametxt = получить_текст_безопасно(fullname.ToString());
                    }
                    if (shortname is string)
                    {
                        fullnametxt = получить_текст_безопасно(shortname.ToString());
                    }

                    // For example, name "A" with short_name "B" gives "A (B)"; with only one of
                    // them present, that one is used alone.
                    if (!string.IsNullOrEmpty(prefnametxt) && !string.IsNullOrEmpty(fullnametxt))
                    {
                        name.Add(prefnametxt + " (" + fullnametxt + ")");
                    }
                    else if(!string.IsNullOrEmpty(fullnametxt))
                    {
                        name.Add(fullnametxt);
                    }
                    else if (!string.IsNullOrEmpty(prefnametxt))
                    {
                        name.Add(prefnametxt);
                    }

                    if (proportion_portion is string)
                    {
                        all.Add("доля участия:", proportion_portion.ToString());
                    }

                    if (inn is string)
                    {
                        all.Add("ИНН:", inn.ToString());
                    }

                    // The address, capital, share count and nominal value are left out of short
                    // descriptions.
                    if (!isShortDesc)
                    {
                        if (addressstr is string)
                        {
                            all.Add("адрес:", addressstr.ToString());
                        }

                        if (capital_sum is string)
                        {
                            // The capital and the nominal value get a " руб." suffix after being
                            // passed through получить_текст_безопасно.
                            all.Add("уставный капитал:", получить_текст_безопасно(capital_sum.ToString()) + " руб.");
                        }

                        if (proportion_stock is string)
                        {
                            all.Add("количество акций:", proportion_stock.ToString());
                        }

                        if (proportion_nominal is string)
                        {
                            all.Add("номинальная стоимость:", получить_текст_безопасно(proportion_nominal.ToString()) + " руб.");
                        }
                    }
                }
            }

            //название (если есть)
            string text = получить_текст_из_словаря(string.Join(", ", name), all, " ");
            
            // The status strings are appended straight after the merged text with no separator.
            string text2 = text + продан_ли_объект(item) + оставлен_ли_за_залоговым_кредитором(item);
            // A period from the text followed by a period from a status would double up, so one is
            // dropped: "text.." becomes "text.".
            if (text2.EndsWith(".."))
            {
                text2 = text2.Substring(0, text2.Length - 1);
            }
            return text2;
        }
    }
}
