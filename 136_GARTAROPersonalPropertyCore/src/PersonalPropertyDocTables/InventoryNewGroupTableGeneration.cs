/*
 * Builds one HTML table for each user-defined property group. The public GenerateTable groups the
 * items by GroupId, takes each group's title from customGroups, and passes the items to the
 * private overload. That overload deserialises every ItemInfo into a CustomItem and decides, from
 * the whole set, whether to show the ownership and quantity columns.
 */
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Text;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization;

namespace GARTARO.PersonalProperty.Core.PersonalPropertyDocTables
{
	public class InventoryNewGroupTableGeneration
	{
		private static readonly ILog _log = LogManager.GetLogger(typeof(InventoryNewGroupTableGeneration));

		private const string MDASH = "&mdash;";

		public static string GenerateTable(IEnumerable<PersonalPropertyGroup> customGroups, IEnumerable<PersonalPropertyItem> items)
		{
			StringBuilder result = new StringBuilder();

			var itemsByGroupEnumerable = from item in items
										 group item by item.GroupId;
			foreach (var item in itemsByGroupEnumerable)
			{
				// A group id with no match in customGroups still gets a table, but with an empty
				// title.
				string tableName = customGroups.FirstOrDefault(g => g.GroupId == item.Key)?.Title ?? string.Empty;
				result.Append(GenerateTable(tableName, from g in item
													   select g));
			}

			return result.ToString();
		}

		private static string GenerateTable(string tableName, IEnumerable<PersonalPropertyItem> items)
		{
			// An empty set returns nothing, so no empty table is written.
			if (!items.Any())
			{
				return string.Empty;
			}

			StringBuilder report = new StringBuilder();
			// This query is deferred, so each Any below and the row loop deserialise every
			// ItemInfo again, three passes in all.
			var deserializeItems = from x in items
								   select JsonConvert.DeserializeObject<CustomItem>(x.ItemInfo);
			bool anyWithQuantity = deserializeItems.Any(x => !string.IsNullOrEmpty(x.Quantity));
			bool anyWithOwnership = deserializeItems.Any(x => x.OwnershipType != PersonalItemOwnershipType.EMPTY.GetDescriptionString());
			report.Append("<table border='1' width='100%' cellpadding='0' cellspacing='0'>");
			report.Append("<tr>");
			// The name, location and mortgagee columns are always present, and each optional
			// column adds one. So both optional columns give 5, one gives 4 and neither gives 3,
			// matching the cells written per row.
			int tableWidth = 3;
			if (anyWithQuantity && anyWithOwnership)
			{
				tableWidth += 2;
			}
			else if (anyWithQuantity || anyWithOwnership)
			{
				tableWidth += 1;
			}
			report.Append(string.Format("<td colspan='{0}' align='center'>", tableWidth))
				.Append("<b>").Append(WebUtility.HtmlEncode(tableName)).Append("</b>")
				.Append("</td>");
			report.Append("</tr>");
			report.Append("<tr>");
			report.Append("<td align='center'>").Append("Наименование (описание) имущества").Append("</td>");
			if (anyWithOwnership)
			{
				report.Append("<td align='center'>").Append("Вид собственности").Append("</td>");
			}
			if (anyWithQuantity)
			{
				report.Append("<td align='center'>").Append("Количество").Append("</td>");
			}
			report.Append("<td align='center'>").Append("Место нахождения").Append("</td>");
			report.Append("<td align='center'>").Append("Сведения о залоге и залогодержателе").Append("</td>");
			report.Append("</tr>");
			foreach (var item in deserializeItems)
			{
				report.Append("<tr>");
				report.Append("<td align='left'>").Append(WebUtility.HtmlEncode(item.Name)).Append("</td>");
				if (anyWithOwnership)
				{
					string text = GetOwnershipText(item);
					// An item with no recognised ownership gets a centred dash, while other items
					// in the same table show their text.
					report.Append("<td align='").Append(string.IsNullOrEmpty(text) ? "center" : "left").Append("'>").Append(string.IsNullOrEmpty(text) ? MDASH : WebUtility.HtmlEncode(text)).Append("</td>");
				}
				if (anyWithQuantity)
				{
					report.Append("<td>").Append(WebUtility.HtmlEncode(item.Quantity)).Append("</td>");
				}
				// A missing address leaves the cell empty rather than dashed.
				report.Append("<td>").Append(WebUtility.HtmlEncode(item.Address?.FullAddress ?? string.Empty)).Append("</td>");
				string text2 = item.MortgageeItem.GetMortgageeReport();
				report.Append("<td align='").Append(string.IsNullOrEmpty(text2) ? "center" : "left").Append("'>").Append(string.IsNullOrEmpty(text2) ? MDASH : text2).Append("</td>");
				report.Append("</tr>");
			}

			report.Append("</table>");
			report.Append("<br />");
			return report.ToString();
		}

		/// <summary>
		/// Maps the stored ownership description to display text. Joint with amount "2" gives
		/// "Совместная, 2", and share with "1/3" gives "Долевая, доля гражданина: 1/3". Individual
		/// ignores the amount, and any other value, including EMPTY, gives an empty string.
		/// </summary>
		private static string GetOwnershipText(CustomItem item)
		{
			if (item.OwnershipType == PersonalItemOwnershipType.JOINT.GetDescriptionString())
			{
				if (!string.IsNullOrEmpty(item.OwnershipAmount))
				{
					return string.Format("Совместная, {0}", item.OwnershipAmount);
				}
				return "Совместная";
			}
			if (item.OwnershipType == PersonalItemOwnershipType.SHARE.GetDescriptionString())
			{
				if (!string.IsNullOrEmpty(item.OwnershipAmount))
				{
					return string.Format("Долевая, доля гражданина: {0}", item.OwnershipAmount);
				}
				return "Долевая";
			}
			if (item.OwnershipType == PersonalItemOwnershipType.INDIVIDUAL.GetDescriptionString())
			{
				return "Индивидуальная";
			}
			return string.Empty;
		}
	}
}
