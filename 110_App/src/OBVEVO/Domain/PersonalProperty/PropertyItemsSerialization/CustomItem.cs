/*
 * Turns a generic property item into a single report line and a readable ownership label.
 * GetReportString joins Name, Description and an ownership phrase through the private
 * AddToReportString helper. That helper uses a comma-led prefix once the builder holds text and a
 * bare prefix otherwise. The OwnershipAmount declared here hides the inherited one, so the share
 * size comes from ownership_amount.
 */
using System;
using System.Text;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;


namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public class CustomItem : PersonalPropertySale, IReportable
	{
		[JsonProperty("ownership_amount")]
		public string OwnershipAmount { get; set; }
		
		[JsonProperty("quantity")]
		public string Quantity { get; set; }
		
		[JsonIgnore]
		public string GetOwnershipTypeText
		{
			get
			{
				// Compares against the description strings of PersonalItemOwnershipType members;
				// any value that matches none of them yields an empty label.
				if (OwnershipType == PersonalItemOwnershipType.INDIVIDUAL.GetDescriptionString())
				{
					return "Индивидуальная";
				}
				if (OwnershipType == PersonalItemOwnershipType.SHARE.GetDescriptionString())
				{
					return "Долевая";
				}
				if (OwnershipType == PersonalItemOwnershipType.JOINT.GetDescriptionString())
				{
					return "Совместная";
				}
				return string.Empty;
			}
		}

		public string GetReportString()
		{
			var sb = new StringBuilder();
			AddToReportString(sb, "", "", Name);
			AddToReportString(sb, ", ", "", Description);

			switch (OwnershipType)
			{
				case "0":
					AddToReportString(sb, ", вид собственности: индивидуальная.", "Вид собственности: индивидуальная.", "", "", true);
					break;
				case "1":
					// Example: Name "Стол", empty Description, OwnershipType "1" and
					// OwnershipAmount "1/3" give "Стол, вид собственности: долевая, размер доли:
					// 1/3".
					AddToReportString(sb, ", вид собственности: долевая, размер доли: ", "Вид собственности: долевая, размер доли: ", OwnershipAmount, "", true);
					break;
				case "2":
					AddToReportString(sb, ", вид собственности: совместная.", "Вид собственности: совместная.", OwnershipAmount, "", true);
					break;
			}
			return sb.ToString();
		}

		private void AddToReportString(StringBuilder sb, string prefixIfNotEmpty, string prefixIfEmpty, string value, string postfix = "", bool addIfEmpty = false)
		{
			// Appends when value has non-whitespace text or addIfEmpty is set; the ownership cases
			// set the flag so their fixed label is written even when value is empty.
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
