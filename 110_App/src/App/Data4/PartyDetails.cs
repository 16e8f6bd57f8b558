/*
 * Holds a party's label, four named parts, region, city and notes. It supports equality by those
 * values, a separator-joined display string, and a JSON round trip through JavaScriptSerializer.
 * NamedPart carries a code and a name, and RequiredPart adds an IsRequired flag that starts true.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Web.Script.Serialization;
using Microsoft.VisualBasic.CompilerServices;
using App.Resources;

namespace App.Data4
{
	[ComVisible(true)]
	public class PartyDetails
	{
		/// <summary>
		/// A non-PartyDetails argument returns false.
		/// </summary>
		public override bool Equals(object other)
		{
			// Null is never equal, the same reference always is, and anything else is compared
			// field by field through IsSameAs.
			bool flag;
			if (object.ReferenceEquals(null, other))
			{
				flag = false;
			}
			else if (object.ReferenceEquals(this, other))
			{
				flag = true;
			}
			else
			{
				flag = other is PartyDetails && this.IsSameAs((PartyDetails)other);
			}
			return flag;
		}

		/// <summary>
		/// other must not be null; Equals screens that case first. Parts are compared by Name only,
		/// so Code and IsRequired never affect equality, and a null part equals one whose Name is
		/// null. The non-short-circuit &amp; evaluates every comparison.
		/// </summary>
		public bool IsSameAs(PartyDetails other)
		{
			return string.Equals(this.Label, other.Label) & string.Equals(this.PrimaryPart?.Name, other.PrimaryPart?.Name) & string.Equals(this.SecondaryPart?.Name, other.SecondaryPart?.Name) & string.Equals(this.ExtraPart?.Name, other.ExtraPart?.Name) & string.Equals(this.MainPart?.Name, other.MainPart?.Name) & string.Equals(this.Region, other.Region) & string.Equals(this.City, other.City) & string.Equals(this.Notes, other.Notes);
		}

		public string ToDisplayString()
		{
			StringBuilder stringBuilder = new StringBuilder();
			// Each non-empty piece is followed by the LocalText487 separator, except Notes, which
			// ends the string without one.
			if (!string.IsNullOrEmpty(this.Label))
			{
				stringBuilder.Append(this.Label + StringTable.LocalText487());
			}
			if (this.PrimaryPart != null && !string.IsNullOrEmpty(this.PrimaryPart.Name))
			{
				stringBuilder.Append(this.PrimaryPart.Name + StringTable.LocalText487());
			}
			if (this.SecondaryPart != null && !string.IsNullOrEmpty(this.SecondaryPart.Name))
			{
				stringBuilder.Append(this.SecondaryPart.Name + StringTable.LocalText487());
			}
			if (this.ExtraPart != null && !string.IsNullOrEmpty(this.ExtraPart.Name))
			{
				stringBuilder.Append(this.ExtraPart.Name + StringTable.LocalText487());
			}
			if (this.MainPart != null && !string.IsNullOrEmpty(this.MainPart.Name))
			{
				stringBuilder.Append(this.MainPart.Name + StringTable.LocalText487());
			}
			if (!string.IsNullOrEmpty(this.Region))
			{
				stringBuilder.Append(this.Region + StringTable.LocalText487());
			}
			if (!string.IsNullOrEmpty(this.City))
			{
				stringBuilder.Append(this.City + StringTable.LocalText487());
			}
			if (!string.IsNullOrEmpty(this.Notes))
			{
				stringBuilder.Append(this.Notes);
			}
			string text = stringBuilder.ToString();
			// Strings of length 0 or 1 are returned unchanged. Otherwise, when the character two
			// from the end equals StringTable.Pf() under a case-sensitive comparison, the last two
			// characters are removed.
			if (text.Length > 1 && Operators.CompareString(text[text.Length - 2].ToString(), StringTable.Pf(), false) == 0)
			{
				text = text.Remove(text.Length - 2, 2);
			}
			return text;
		}

		public string ToJson()
		{
			return new JavaScriptSerializer().Serialize(this);
		}

		public PartyDetails()
		{
		}

		/// <summary>
		/// A null or empty json leaves every field null. Otherwise parts are copied only when
		/// present, while Region, City, Notes and Label are copied even when null.
		/// </summary>
		public PartyDetails(string json)
		{
			if (!string.IsNullOrEmpty(json))
			{
				PartyDetails details = new JavaScriptSerializer().Deserialize<PartyDetails>(json);
				if (details.PrimaryPart != null)
				{
					this.PrimaryPart = details.PrimaryPart;
				}
				if (details.SecondaryPart != null)
				{
					this.SecondaryPart = details.SecondaryPart;
				}
				if (details.ExtraPart != null)
				{
					this.ExtraPart = details.ExtraPart;
				}
				if (details.MainPart != null)
				{
					this.MainPart = details.MainPart;
				}
				this.Region = details.Region;
				this.City = details.City;
				this.Notes = details.Notes;
				this.Label = details.Label;
			}
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		public string Label;

		public PartyDetails.NamedPart PrimaryPart;

		public PartyDetails.NamedPart SecondaryPart;

		public PartyDetails.RequiredPart ExtraPart;

		public PartyDetails.NamedPart MainPart;

		public string Region;

		public string City;

		public string Notes;

		public class RequiredPart : PartyDetails.NamedPart
		{
			/// <summary>
			/// A deserialized RequiredPart keeps IsRequired true unless the JSON supplies a value.
			/// </summary>
			public RequiredPart()
			{
				IsRequired = true;
			}

			public bool IsRequired;
		}

		public class NamedPart
		{
			public string Code;

			public string Name;
		}
	}
}
