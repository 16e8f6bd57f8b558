/*
 * Derives a subgroup label or a numeric subgroup code for a personal property item from the JSON
 * text in its ItemInfo, choosing the lookup by the exact title of the item's group. Both entry
 * points deserialize ItemInfo into a string-keyed dictionary and read the key "vid" for the money
 * group and "type" for every other group. The label path hands that code to a per-group switch of
 * Russian names, while the code path parses it as an integer. An exception raised inside either
 * try block is logged and becomes an empty string or 0 instead of reaching the caller.
 */
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using OBVEVO.Domain.PersonalProperty;

namespace App.Exchange
{
	internal class PersonalPropertyLabelHelper
	{
		private static readonly ILog Log = LogManager.GetLogger(typeof(PersonalPropertyLabelHelper));

		/// <summary>
		/// A null group returns early, before any parsing, so item is not read in that case.
		/// </summary>
		internal static string GetSubgroupName(PersonalPropertyItem item, PersonalPropertyGroup group)
		{
			if (group == null)
			{
				return string.Empty;
			}

			try
			{
				var subgroup = string.Empty;
				var iteminfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
				// JSON numbers and strings turn into the same text here, so 2 and "2" both yield
				// "2". A missing key or a null value leaves the code empty, and the group switches
				// below send that to their default branch.
				if (iteminfo.ContainsKey("type") && iteminfo["type"] != null)
				{
					subgroup = iteminfo["type"].ToString();
				}
				else
				{
					subgroup = string.Empty;
				}

				// Titles are compared exactly, and a group whose title matches no case gets an
				// empty label.
				switch (group.Title)
				{
					case "Недвижимое имущество":
						return GetRealEstateSubgroupName(subgroup);
					case "Движимое имущество":
						return GetMovablePropertySubgroupName(subgroup);
					case "Денежные средства":
						// Money items keep their code under "vid", which replaces the "type" value
						// read above.
						subgroup = iteminfo.ContainsKey("vid") ? iteminfo["vid"].ToString() : string.Empty;
						return GetMoneySubgroupName(subgroup);
					case "Акции и иное участие в коммерческих организациях":
						return GetSharesSubgroupName(subgroup);
					case "Ценные бумаги":
						return GetSecuritiesSubgroupName(subgroup);
					case "Ценное имущество":
						return GetValuablePropertySubgroupName(subgroup);
					case "Дебиторская задолженность":
						return GetReceivablesSubgroupName(subgroup);
					case "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации":
						return GetIntellectualPropertySubgroupName(subgroup);
					default:
						{
							return string.Empty;
						}
				}
			}
			catch (Exception ex)
			{
				Log.ErrorFormat("Ошибка при получении наименования подгруппы: {0}", ex);
				return string.Empty;
			}
		}

		/// <summary>
		/// Codes 0 to 3 have their own labels. Code 4 and any unrecognised code share the catch-all
		/// label.
		/// </summary>
		private static string GetRealEstateSubgroupName(string subgroup)
		{
			switch (subgroup)
			{
				case "0":
					return "Земельные участки";
				case "1":
					return "Жилые дома";
				case "2":
					return "Квартиры";
				case "3":
					return "Гаражи";
				case "4":
					return "Иное недвижимое имущество";
				default:
					return "Иное недвижимое имущество";
			}
		}

		private static string GetMovablePropertySubgroupName(string subgroup)
		{
			switch (subgroup)
			{
				case "0":
					return "Автомобили легковые";
				case "1":
					return "Автомобили грузовые";
				case "2":
					return "Мототранспортные средства";
				case "3":
					return "Сельскохозяйственная техника";
				case "4":
					return "Водный транспорт";
				case "5":
					return "Воздушный транспорт";
				case "6":
					return "Иные транспортные средства";
				default:
					return "Иные транспортные средства";
			}
		}

		/// <summary>
		/// Only code 1 maps to cash. Code 0 and anything else give the settlement-account label.
		/// </summary>
		private static string GetMoneySubgroupName(string subgroup)
		{
			switch (subgroup)
			{
				case "1":
					return "Наличные денежные средства";
				case "0":
				default:
					return "Денежные средства на расчетных счетах";
			}
		}

		/// <summary>
		/// The shares, securities, receivables and intellectual property groups yield an empty
		/// label for every code.
		/// </summary>
		private static string GetSharesSubgroupName(string subgroup)
		{
			return string.Empty;
		}

		private static string GetSecuritiesSubgroupName(string subgroup)
		{
			return string.Empty;
		}

		private static string GetValuablePropertySubgroupName(string subgroup)
		{
			switch (subgroup)
			{
				case "0":
					return "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши";
				case "1":
					return "Предметы искусства";
				case "2":
					return "Имущество, необходимое для профессиональных занятий";
				case "3":
					return "Иное ценное имущество";
				default:
					return "Иное ценное имущество";
			}
		}

		private static string GetReceivablesSubgroupName(string subgroup)
		{
			return string.Empty;
		}

		private static string GetIntellectualPropertySubgroupName(string subgroup)
		{
			return string.Empty;
		}

		/// <summary>
		/// Unlike the label method, this one does not check for a null group up front; the
		/// resulting exception is caught and gives 0. Example: {"type":"5"} in a non-money group
		/// returns 5, while {"type":"x"} returns 0.
		/// </summary>
		internal static int GetSubgroupTypeCode(PersonalPropertyItem item, PersonalPropertyGroup group)
		{
			try
			{
				var iteminfo = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
				if (group.Title == "Денежные средства")
				{
					if (iteminfo.ContainsKey("vid"))
					{
						// The TryParse result can be ignored because a failed parse already leaves
						// the out value at 0.
						int.TryParse(iteminfo["vid"].ToString(), out int subgroup);
						return subgroup;
					}
					else
					{
						return 0;
					}
				}
				else
				{
					if (iteminfo.ContainsKey("type"))
					{
						int subgroup = 0;
						if (int.TryParse(iteminfo["type"].ToString(), out subgroup))
						{
							return subgroup;
						}
						else
						{
							return 0;
						}
					}
					else
					{
						return 0;
					}
				}
				
			}
			catch (Exception ex)
			{
				Log.ErrorFormat("Ошибка при получении типа подгруппы: {0}", ex);
				return 0;
			}
		}
	}
}
