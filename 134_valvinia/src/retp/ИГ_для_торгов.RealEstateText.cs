/*
 * Builds a text description of an item for this partial class. Items whose is_personal is false
 * yield just their name. Other items get labelled fields taken from their json, which may be a
 * JSON string or an already parsed dictionary. Those fields are formatted with the name, then the
 * results of two other methods are appended.
 */
using System;
using System.Collections.Generic;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        /// <summary>
        /// When isShortDesc is true, the address and ownership fields are dropped, leaving at most
        /// area, category and cadastral number.
        /// </summary>
        private static String получить_текст_недвижимого_имущества(dynamic item, bool isShortDesc = false)
        {
            if (!item.is_personal)
            {
                return item.name;
            }
            else
            {
                JavaScriptSerializer js = new JavaScriptSerializer();
                Dictionary<String, String> ret = new Dictionary<String, String>();
                if (item.json != null)
                {
                    Dictionary<String, Object> dic = new Dictionary<string, object>();
                    // json may arrive as raw JSON text or as an already parsed dictionary; both
                    // paths end up in dic.
                    if (item.json is String)
                    {
                        dic = js.Deserialize<Dictionary<String, Object>>(item.json);
                    }
                    else
                    {
                        dic = item.json;
                    }
                    // Deserializing the JSON text "null" gives null, which skips every field.
                    if (dic != null)
                    {
                        // Each placeholder is a plain Object, not a String, so a missing key
                        // leaves it in place and the matching field is skipped below.
                        Object area = new Object();
                        Object category = new Object();
                        Object address = new Object();
                        Object kadastr_number = new Object();
                        Object vid = new Object();
                        if (dic.ContainsKey("area"))
                        {
                            dic.TryGetValue("area", out area);
                        }
                        if (dic.ContainsKey("category"))
                        {
                            dic.TryGetValue("category", out category);
                        }
                        if (dic.ContainsKey("address"))
                        {
                            dic.TryGetValue("address", out address);
                        }
                        if (dic.ContainsKey("kadastr_number"))
                        {
                            dic.TryGetValue("kadastr_number", out kadastr_number);
                        }
                        if (dic.ContainsKey("vid"))
                        {
                            dic.TryGetValue("vid", out vid);
                        }
                        Object address_text = new Object();
                        // The address is used only when it is a nested object with a "text" entry;
                        // a plain string address yields nothing.
                        if (address is Dictionary<String, Object>)
                        {
                            (address as Dictionary<String, Object>).TryGetValue("text", out address_text);
                        }

                        // Only string values are used. JavaScriptSerializer turns a JSON number
                        // into a numeric type, so "45.5" gives "45.5 кв.м" while 45.5 gives no
                        // area line.
                        if (area is String)
                        {
                            // Each label is added at most once, so Add cannot hit a duplicate key.
                            ret.Add("площадь:", area.ToString() + " кв.м");
                        }
                        if (category is String)
                        {
                            ret.Add("назначение:", category.ToString());
                        }
                        if (kadastr_number is String)
                        {
                            ret.Add("кадастровый (условный) номер:", kadastr_number.ToString());
                        }
                        if (!isShortDesc)
                        {
                            if (address_text is String)
                            {
                                ret.Add("адрес (местонахождение):", address_text.ToString());
                            }
                            if (vid is String)
                            {
                                ret.Add("вид собственности:", vid.ToString());
                            }
                        }
                    }
                }
                // ret may be empty when json is null or holds none of the keys; the name is still
                // passed on.
                return получить_текст_из_словаря(item.name, ret)
                    + продан_ли_объект(item)
                    + оставлен_ли_за_залоговым_кредитором(item);
            }
        }
    }
}
