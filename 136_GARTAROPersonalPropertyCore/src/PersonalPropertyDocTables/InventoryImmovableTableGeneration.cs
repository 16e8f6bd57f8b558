/*
 * Builds the HTML table of real estate for a property inventory from PersonalPropertyItem records.
 * GenerateTable writes the title and five column headings, then asks PersonalPropertyItemHelper
 * for the items of each "type" code "0" to "4" and passes each subgroup to
 * CreateImmovableTableRow. That method writes a subgroup heading row and then one row per item.
 * The item cells come from the item's ItemInfo JSON, parsed into a dictionary and read by the Get*
 * helpers. Each step catches and logs its own exceptions, so a bad item or subgroup gives a
 * shorter table instead of a failure.
 */
using System;
using System.Text;
using System.Linq;
using System.Net;
using System.Collections.Generic;
using log4net;
using Newtonsoft.Json;

using OBVEVO.Domain.PersonalProperty;


namespace GARTARO.PersonalProperty.Core.PersonalPropertyDocTables
{
	public class InventoryImmovableTableGeneration
	{
		private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryImmovableTableGeneration));

		/// <summary>
		/// HTML entity for an em dash, written into cells that have nothing to show so they are not
		/// left blank.
		/// </summary>
		private const string MDASH = "&mdash;";

		/// <summary>
		/// The colspan of five in the title row must match the five headings and the five cells
		/// that every later row writes.
		/// </summary>
		public static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
		{
			StringBuilder report = new StringBuilder();

			report.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

			report
				.Append("<tr>")
				.Append("<td colspan=\"5\" align=\"center\">")
				.Append("<b>")
				.Append("Недвижимое имущество")
				.Append("</b>")
				.Append("</td>")
				.Append("</tr>");

			report.Append("<tr>");
			report.Append("<td align=\"center\">").Append("Вид и наименование имущества").Append("</td>");
			report.Append("<td align=\"center\">").Append("Вид собственности").Append("</td>");
			report.Append("<td align=\"center\">").Append("Местонахождение (адрес)").Append("</td>");
			report.Append("<td align=\"center\">").Append("Площадь (кв. м)").Append("</td>");
			report.Append("<td align=\"center\">").Append("Сведения о залоге и залогодержателе").Append("</td>");
			report.Append("</tr>");

			// Subgroups are written in this fixed order; if one lookup throws, the ones after it
			// are skipped but the closing tag below is still appended.
			try
			{
				// Земельные участки
				report.Append(CreateImmovableTableRow("Земельные участки", PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "0")));

				// Жилые дома, дачи
				report.Append(CreateImmovableTableRow("Жилые дома, дачи", PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "1")));

				// Квартиры
				report.Append(CreateImmovableTableRow("Квартиры", PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "2")));

				// Гаражи
				report.Append(CreateImmovableTableRow("Гаражи", PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "3")));

				// Иное недвижимое имущество
				report.Append(CreateImmovableTableRow("Иное недвижимое имущество", PersonalPropertyItemHelper.GetItemsInSubTroup(items, "type", "4")));
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при формировании таблицы имущества гражданина группы \"Недвижимое имущество\": {0}", ex);
			}

			report.Append("</table>");

			//таблица должна быть в самой таблице, cause таблицы в таблице
			report.Append("<p>").Append("</p>");

			return report.ToString();
		}

		private static string CreateImmovableTableRow(string tableTitle, IEnumerable<PersonalPropertyItem> items)
		{
			StringBuilder report = new StringBuilder();

			try
			{
				report.Append("<tr>");
					report.Append("<td>").Append(tableTitle).Append(":").Append("</td>");
					// A non-empty subgroup gets four blank cells after its title, since its items
					// follow on their own rows; an empty one gets four dashes instead.
					if (items.Count() > 0)
					{
						report.Append("<td>").Append("</td>");
						report.Append("<td>").Append("</td>");
						report.Append("<td>").Append("</td>");
						report.Append("<td>").Append("</td>");
					}
					else
					{
						report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
						report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
						report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
						report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					}
				report.Append("</tr>");

				if (items.Count() > 0)
				{
					foreach (var item in items)
					{
						// Each item's ItemInfo is parsed afresh into a loose key/value dictionary
						// that all the Get* helpers below read from.
						var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, Object>>(item.ItemInfo);

						report.Append("<tr>");
						report.Append("<td>").Append(item.InventoryReport).Append("</td>");
						report.Append("<td>").Append(WebUtility.HtmlEncode(GetImmovableOwnershipType(jsonObj))).Append("</td>");
						report.Append("<td>").Append(WebUtility.HtmlEncode(GetImmovableAddress(jsonObj))).Append("</td>");
						report.Append("<td>").Append(WebUtility.HtmlEncode(GetArea(jsonObj))).Append("</td>");
						// GetMortgagee returns the whole cell, not just its text, so the row keeps
						// its fifth cell even when the mortgagee data cannot be read.
						report.Append(GetMortgagee(jsonObj));
						report.Append("</tr>");
					}
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при формировании строк по подгруппе:\r\nПодгруппа: {0}\r\nОшибка: {1}", tableTitle, ex);
			}

			return report.ToString();
		}

		/// <summary>
		/// Joins the "text" values under "address" and "storage_address": "A" and "B" give "Место
		/// нахождения: A. Место хранения: B", only "B" gives "Место хранения: B", and neither gives
		/// an empty string.
		/// </summary>
		private static string GetImmovableAddress(IDictionary<string, Object> jsonObj)
		{
			string result = string.Empty;

			try
			{
				string address = PersonalPropertyItemHelper.GetNestedField(jsonObj, "address", "text");
				string storageAddress = PersonalPropertyItemHelper.GetNestedField(jsonObj, "storage_address", "text");

				if (!string.IsNullOrEmpty(address))
				{
					result = "Место нахождения: " + address;
				}

				if (!string.IsNullOrEmpty(storageAddress))
				{
					result += (string.IsNullOrEmpty(result) ? "Место хранения: " : ". Место хранения: ") + storageAddress;
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при получении адреса объекта ИГ: {0}", ex);
			}

			return result;
		}

		/// <summary>
		/// Returns the "area" value as text, or an empty string if the key is missing, null or
		/// renders as empty.
		/// </summary>
		private static string GetArea(IDictionary<string, Object> jsonObj)
		{
			string result = string.Empty;

			try
			{
				object area;
				if (jsonObj.TryGetValue("area", out area) && area != null && !string.IsNullOrEmpty(area.ToString()))
				{
					return area.ToString();
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при получении прощади объекта ИГ: {0}", ex);
			}

			return result;
		}

		/// <summary>
		/// Converts the "mortgagee" entry back to JSON text and deserialises it into a Mortgagee
		/// for its report; a missing key or a failed parse both give a centred dash cell.
		/// </summary>
		private static string GetMortgagee(IDictionary<string, Object> jsonObj)
		{
			var report = new StringBuilder();

			try
			{
				if (jsonObj.ContainsKey("mortgagee"))
				{
					var mortgagee = JsonConvert.DeserializeObject<Mortgagee>(jsonObj["mortgagee"].ToString());

					report.Append("<td>").Append(mortgagee.MortgageeReport()).Append("</td>");
				}
				else
				{
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
				}
			}
			catch (Exception ex)
			{
				report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
				_log.ErrorFormat("Ошибка при получении сведений о залогодержателе: {0}", ex);
			}

			return report.ToString();
		}

		/// <summary>
		/// Starts from the "vid" text and appends the "ownership" value in a form chosen by that
		/// text, ignoring case: vid "Долевая" with ownership "1/2" gives "Долевая. Доля гражданина:
		/// 1/2". Without a "vid" key the result is empty even if "ownership" is present.
		/// </summary>
		private static string GetImmovableOwnershipType(IDictionary<string, Object> jsonObj)
		{
			string result = string.Empty;

			try
			{
				if(!jsonObj.ContainsKey("vid"))
				{
					return result;
				}

				object code;
				if (jsonObj.TryGetValue("vid", out code) && !string.IsNullOrEmpty(code.ToString()))
				{
					result += code.ToString();
				}

				object ownershipType;
				if (jsonObj.TryGetValue("ownership", out ownershipType) && !string.IsNullOrEmpty(ownershipType.ToString()))
				{
					switch (code.ToString().ToLower())
					{
						// 2 Совместная
						case "совместная":
							result += " c " + ownershipType.ToString();
							break;
						//1 Долевая
						case "долевая":
							result += ". Доля гражданина: " + ownershipType.ToString();
							break;
						//0 Индивидуальна
						case "индивидуальная":
						// Any other vid text, including an empty one, joins with a comma, so
						// "Индивидуальная" with "X" gives "Индивидуальная, X".
						default:
							result += ", " + ownershipType.ToString();
							break;
					}
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при получении сведений о виде собственности недвижимости: {0}", ex);
			}

			return result;
		}
	}
}
