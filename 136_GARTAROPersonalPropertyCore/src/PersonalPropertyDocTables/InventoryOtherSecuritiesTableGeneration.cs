/*
 * Builds the five-column HTML table of securities, one row per item with its name, issuer, nominal
 * value, total count and mortgagee cell. Each item's ItemInfo JSON is parsed into a dictionary and
 * read through PersonalPropertyItemHelper, and GetMortgagee supplies the last cell.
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
	public class InventoryOtherSecuritiesTableGeneration
	{
		private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryOtherSecuritiesTableGeneration));

		private const string MDASH = "&mdash;";

		public static string GenerateTable(IEnumerable<PersonalPropertyItem> items)
		{
			StringBuilder report = new StringBuilder();

			report.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\">");

			report
				.Append("<tr>")
				.Append("<td colspan=\"5\" align=\"center\">")
				.Append("<b>")
				.Append("Ценные бумаги")
				.Append("</b>")
				.Append("</td>")
				.Append("</tr>");

			report.Append("<tr>");
			report.Append("<td align=\"center\">").Append("Вид ценной бумаги").Append("</td>");
			report.Append("<td align=\"center\">").Append("Лицо, выпустившее ценную бумагу").Append("</td>");
			report.Append("<td align=\"center\">").Append("Номинальная величина обязательства (руб.)").Append("</td>");
			report.Append("<td align=\"center\">").Append("Общее количество").Append("</td>");
			report.Append("<td align=\"center\">").Append("Сведения о залоге и залогодержателе").Append("</td>");
			report.Append("</tr>");

			try
			{
				// No items gives a single row of five dashes, one under each heading.
				if(items.Count() == 0)
				{
					report.Append("<tr>");
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					report.Append("<td align=\"center\">").Append(MDASH).Append("</td>");
					report.Append("</tr>");
				}
				else
				{
					// If parsing an item throws, the exception is logged below. Rows written
					// before it remain, later items are skipped, and the table is still closed.
					foreach (var item in items)
					{
						var jsonObj = JsonConvert.DeserializeObject<Dictionary<string, Object>>(item.ItemInfo);
						double amount = PersonalPropertyItemHelper.GetDoubleField(jsonObj, "nominal");
						// Total and issuer keep the raw text of their fields and are only
						// HTML-encoded on output.
						string total = PersonalPropertyItemHelper.GetField(jsonObj, "total");
						string surety = PersonalPropertyItemHelper.GetField(jsonObj, "person_released_security");

						report.Append("<tr>");
							report.Append("<td>").Append(WebUtility.HtmlEncode(item.Name)).Append("</td>");
							report.Append("<td>").Append(WebUtility.HtmlEncode(surety)).Append("</td>");
							// A nominal value of zero shows as an empty cell; otherwise it gets
							// two decimals, so 1500 becomes "1500.00", with the current culture's
							// decimal separator.
							report.Append("<td align=\"right\">").Append(amount != 0 ? string.Format("{0:0.00}", amount) : string.Empty).Append("</td>");
							report.Append("<td align=\"right\">").Append(WebUtility.HtmlEncode(total)).Append("</td>");
							report.Append(GetMortgagee(jsonObj));
						report.Append("</tr>");
					}
				}
			}
			catch (Exception ex)
			{
				_log.ErrorFormat("Ошибка при формировании таблицы с объектами имущества гражданина группы \"Ценные бумаги\": {0}", ex);
			}

			report.Append("</table>");

			//таблица должна быть в самой таблице, cause таблицы в таблице
			report.Append("<p>").Append("</p>");

			return report.ToString();
		}

		/// <summary>
		/// Converts the "mortgagee" entry back to JSON text and deserialises it into a Mortgagee
		/// for its report. A missing key or a failed parse gives a centred dash, which keeps five
		/// cells per row.
		/// </summary>
		private static string GetMortgagee(IDictionary<string, Object> jsonObj)
		{
			var report = new StringBuilder();

			try
			{
				if (jsonObj.ContainsKey("mortgagee"))
				{
					var mortgagee = JsonConvert.DeserializeObject<Mortgagee>(jsonObj["mortgagee"].ToString());

					report.Append("<td align=\"left\">").Append(mortgagee.MortgageeReport()).Append("</td>");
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
	}
}
