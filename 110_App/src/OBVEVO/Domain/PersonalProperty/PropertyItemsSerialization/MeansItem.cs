/*
 * Renders a funds item as its name followed by its description, joined with a comma when both are
 * present.
 */
using System;
using System.Text;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
using Newtonsoft.Json;

namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class MeansItem : PersonalPropertySale, IReportable
	{
		public string GetReportString()
		{
			var sb = new StringBuilder();
			AddToReportString(sb, "", "", Name);
			if (!string.IsNullOrEmpty(Description))
			{
				AddToReportString(sb, ", ", "", Description);
			}

			return sb.ToString();
		}

		private void AddToReportString(StringBuilder sb, string prefixIfNotEmpty, string prefixIfEmpty, string value, string postfix = "", bool addIfEmpty = false)
		{
			// A blank Name is skipped, so the description then starts the line without a leading
			// comma because the builder is still empty.
			if (!String.IsNullOrWhiteSpace(value) | addIfEmpty)
			{
				sb.Append(sb.Length > 0 ? prefixIfNotEmpty : prefixIfEmpty);
				sb.Append(value);
				if (!string.IsNullOrEmpty(postfix))
				{
					sb.Append(postfix);
				}
			}
		}
	}
}
