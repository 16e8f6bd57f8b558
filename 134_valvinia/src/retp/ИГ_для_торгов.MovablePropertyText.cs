/*
 * Builds a text description of a movable-property item. Items whose is_personal is false return
 * just their name. Personal items read a field set from item.json, given either as a JSON string
 * or as an already-parsed dictionary, and turn chosen keys into labelled entries. Those entries
 * and the name go to получить_текст_из_словаря, and the texts from продан_ли_объект and
 * оставлен_ли_за_залоговым_кредитором are appended.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;

namespace valvinia.retp
{
	public static partial class ИГ_для_торгов
	{
		private static string получить_текст_движимого_имущества(dynamic item, bool isShortDesc = false)
		{
			if (!item.is_personal)
			{
				return item.name;
			}
			else
			{
				JavaScriptSerializer serializer = new JavaScriptSerializer();
				Dictionary<string, string> sb = new Dictionary<string, string>();

				if (item.json != null)
				{
					Dictionary<string, dynamic> json = new Dictionary<string, dynamic>();

					if (item.json is string)
						json = serializer.Deserialize<Dictionary<string, dynamic>>(item.json);
					else
						json = (Dictionary<string, dynamic>)item.json;

					// Only a dictionary result is used; when it is null, sb stays empty and the
					// item is described by its name alone.
					if (json != null)
					{
						// Every call adds an entry even when the key is absent: val is then null
						// and the entry holds only the suffix, so a missing "massa" yields " кг".
						// Dictionary.Add throws on a repeated label, so display names must stay
						// distinct.
						void AddField(string jsonKey, string displayName, string suffix)
						{
							json.TryGetValue(jsonKey, out dynamic val);
							sb.Add(displayName, val + suffix);
						}

						AddField("marka", "марка:", "");
						AddField("model", "модель:", "");
						AddField("year", "год изготовления:", "");

						// The short form stops after make, model and year.
						if (!isShortDesc)
						{
							AddField("color", "цвет:", "");
							AddField("country", "изготовитель (страна):", "");
							AddField("model_engine", "модель двигателя:", "");
							AddField("type_engine", "тип двигателя:", "");
							AddField("engine_number", "двигатель №:", "");
							AddField("power_engine", "мощность двигателя, л. с. (кВт):", "");
							AddField("volume_engine", "рабочий объем двигателя, куб. см:", "");
							AddField("chassis_number", "шасси (рама) №:", "");
							AddField("body_number", "кузов №:", "");
							AddField("ecological_class", "экологический класс:", "");
							AddField("max_massa", "разрешенная максимальная масса:", " кг");
							AddField("massa", "масса без нагрузки:", " кг");
							AddField("organization_manufacturer", "организация-изготовитель ТС:", "");

							// These start as plain objects, so a missing key fails the later "is
							// string" checks and that line is skipped.
							dynamic type = new object();
							dynamic identification_number = new object();
							dynamic pts = new object();
							dynamic gos_number = new object();

							if (json.ContainsKey("type"))
								json.TryGetValue("type", out type);

							if (json.ContainsKey("identification_number"))
								json.TryGetValue("identification_number", out identification_number);

							if (json.ContainsKey("pts"))
								json.TryGetValue("pts", out pts);

							if (json.ContainsKey("gos_number"))
								json.TryGetValue("gos_number", out gos_number);

							List<string> excludeTypes = new List<string>() { "4", "5", "6" };

							// For type "4", "5" or "6" given as a string, the identifier gets a
							// generic label and ПТС and г/н are omitted. Any other type, or a
							// non-string one, gets VIN, ПТС and г/н labels.
							if (type is string && excludeTypes.Contains(type?.ToString()))
							{
								if (identification_number is string)
									sb.Add("идентификационный номер:", identification_number.ToString());
							}
							else
							{
								if (identification_number is string)
									sb.Add("VIN:", identification_number.ToString());

								if (pts is string)
									sb.Add("ПТС:", pts.ToString());

								if (gos_number is string)
									sb.Add("г/н:", gos_number.ToString());
							}
						}
					}
				}

				return получить_текст_из_словаря(item.name, sb) + продан_ли_объект(item) + оставлен_ли_за_залоговым_кредитором(item);
			}
		}
	}
}
