/*
 * Builds a status suffix for a dynamic item from its json, which may be a JSON string or a ready
 * dictionary. It also sets item_sold and adds a not-included note before the sold and
 * pledge-creditor texts.
 */
using Npgsql;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
	public static partial class ИГ_для_торгов
	{
		private static string получить_статус_дебиторской_задолженности(dynamic item)
		{
			var serializer = new JavaScriptSerializer();
			
			if(item.json != null)
			{
				Dictionary<string, object> dict = new Dictionary<string, object>();
				
				if(item.json is string)
				{
					dict = serializer.Deserialize<Dictionary<string, object>>(item.json);
				}
				else
				{
					dict = item.json;
				}
				
				if(dict != null)
				{
					if(dict.ContainsKey("accounts_receivable_status"))
					{
						object status_value; dict.TryGetValue("accounts_receivable_status", out status_value);
						// A missing or unparsable status leaves status at 0, so item_sold becomes
						// false. Only the value 3 sets it true.
						int status; int.TryParse(Convert.ToString(status_value), out status);
						
						item.item_sold = (status == 3);
					}
					
					// A plain object is not a bool, so an absent key adds no note.
					var not_included = new Object();
					if(dict.ContainsKey("not_included"))
					{
						dict.TryGetValue("not_included", out not_included);
					}					
					
					return ((not_included is bool && (bool)not_included ? " (объект не включен в конкурсную массу)" : string.Empty) + продан_ли_объект(item)) + оставлен_ли_за_залоговым_кредитором(item);
				}
			}
				
			// When there is no json, or the dictionary is null, only the sold text is returned.
			return продан_ли_объект(item);
		}
	}
}
