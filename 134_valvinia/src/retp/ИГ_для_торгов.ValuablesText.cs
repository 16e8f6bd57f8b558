/*
 * Builds a one-line text description of a valuable item for trading, using the dynamic item's
 * is_personal flag, its name and an optional json block that may describe where the item is
 * stored. For personal items the name and a storage phrase are joined by commas, then the texts
 * from продан_ли_объект and оставлен_ли_за_залоговым_кредитором are appended.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using gartaro;

namespace valvinia.retp
{
    public static partial class ИГ_для_торгов
    {
        /// <summary>
        /// isShortDesc skips the json storage lookup, so the result then holds only the cleaned
        /// name and the two appended texts.
        /// </summary>
        private static string получить_текст_для_ценного_имущества(dynamic item, bool isShortDesc = false)
        {
            // Items that are not personal return their raw name unchanged, with no cleaning and
            // nothing appended.
            if (!item.is_personal)
            {
                return item.name;
            }
            else
            {
                var desc = new System.Collections.Generic.List<string>();

                // The cleaned name is written back onto item.name, so the caller's object is
                // changed as well.
                item.name = получить_текст_безопасно(item.name);

                if (!string.IsNullOrEmpty(item.name))
                {
                    desc.Add(item.name);
                }

                if (!isShortDesc)
                {
                    if (item.json != null)
                    {
                        string storage_desc = string.Empty;
                        // json may arrive either as a JSON string, which is deserialized, or as a
                        // ready Dictionary<string, object>, which is cast directly.
                        var js = new System.Web.Script.Serialization.JavaScriptSerializer();
                        
                        // десерилиазация из строки в объект типа Dictionary
                        Dictionary<string, object> deserialized_json = (item.json is string) ? js.Deserialize<Dictionary<string, object>>(item.json) : (Dictionary<string, object>)item.json;

                        if (deserialized_json != null)
                        {
                            var obj_storage_type = new object();
                            // When the key is absent, obj_storage_type stays a plain object, fails
                            // the type check below and falls through to the bank-deposit branch;
                            // an explicit null value goes there too.
                            if (deserialized_json.ContainsKey("storage_type")) deserialized_json.TryGetValue("storage_type", out obj_storage_type);
                            if (obj_storage_type != null && (obj_storage_type is string || obj_storage_type is int || obj_storage_type is double))
                            {
                                // A value that does not parse as an int becomes 0 and is treated
                                // as an address, so "abc" or 1.5 both take the address path; any
                                // other number yields no storage text.
                                int value; int storage_type = Int32.TryParse(obj_storage_type.ToString(), out value) ? value : 0;
                                if (storage_type == 0) // адрес хранения
                                {
                                    object storage_address = new object();
                                    if (deserialized_json.ContainsKey("storage_address")) deserialized_json.TryGetValue("storage_address", out storage_address);

                                    object storage_address_to_text = new object();

                                    // The address is used only if storage_address is itself a
                                    // dictionary with a non-empty string under "text".
                                    if (storage_address is Dictionary<string, object> diction_storage_address)
                                    {
                                        if (diction_storage_address.ContainsKey("text")) diction_storage_address.TryGetValue("text", out storage_address_to_text);
                                    }

                                    if (storage_address_to_text is string && !string.IsNullOrEmpty(storage_address_to_text.ToString()))
                                    {
                                        storage_desc = получить_текст_безопасно(storage_address_to_text.ToString());
                                    }
                                }
                            }
                            else
                            {
                                // Used when storage_type is missing, null or of another type: the
                                // storage text comes from the credit institution name.
                                object storage_credit_institutions = new object();
                                object storage_requisitet = new object();
                                if (deserialized_json.ContainsKey("storage_credit_institution")) deserialized_json.TryGetValue("storage_credit_institution", out storage_credit_institutions);
                                if (deserialized_json.ContainsKey("storage_requisitet")) deserialized_json.TryGetValue("storage_requisitet", out storage_requisitet);

                                if (storage_credit_institutions is string)
                                {
                                    storage_desc = получить_текст_безопасно(storage_credit_institutions.ToString());

                                    // Contract details are appended only to a non-empty
                                    // institution name, so requisites alone give no text.
                                    if (storage_requisitet is string && !string.IsNullOrEmpty(storage_desc) && !string.IsNullOrEmpty(storage_requisitet.ToString()))
                                    {
                                        storage_desc = string.Format("{0} (договор {1})", storage_desc, storage_requisitet);
                                    }
                                }
                            }

                            if (!string.IsNullOrEmpty(storage_desc))
                            {
                                desc.Add("место хранения: " + storage_desc);
                            }
                        }
                    } 
                }

                // For example, name "Авто", institution "Б" and requisites "12" give "Авто, место
                // хранения: Б (договор 12)" followed by the two appended texts.
                return string.Join(", ", desc) + продан_ли_объект(item) + оставлен_ли_за_залоговым_кредитором(item);
            }
        }
    }
}
