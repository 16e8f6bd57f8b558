/*
 * Turns manager and procedure rows into text fragments for messages. Each of the four field
 * formatters wraps a non-empty value in its own StringTable format and returns an empty string
 * otherwise, so absent data adds nothing. BuildDecreeText gathers an ownership kind, a date and a
 * joined contact name from a procedure, then passes them to BuildStatusText, which assembles the
 * sentence.
 */
using System;
using System.Linq;
using System.Text;

namespace App.Efrsb.CreditorReport
{
    using AmaCore;
    using App.Data4;
    using App.Resources;
    using DataAccess;
    using ManagerRow = CreditorRegistry.ManagerDataSet.ManagerRow;
    using ManagerProcedureRow = CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow;
    using ContactRow = CreditorRegistry.BankContactCollection.ContactRow;

    public class MessageTextFormatter
	{
		public static string FormatFirstField(string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				return string.Format(StringTable.CachedString8011(), value);
			}
			return string.Empty;
		}

		public static string FormatFirstField(ManagerRow manager)
		{
			// If manager is null, the null-conditional yields null and ?? turns it into true, so
			// the empty branch is taken without reading Column10.
			return FormatFirstField((manager?.IsColumn10Null() ?? true) ? string.Empty : manager.Column10);
		}

		public static string FormatSecondField(string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				return string.Format(StringTable.CachedString8012(), value);
			}
			return string.Empty;
		}

		public static string FormatSecondField(ManagerRow manager)
		{
			return FormatSecondField((manager?.IsColumn12Null() ?? true) ? string.Empty : manager.Column12);
		}

		public static string FormatThirdField(string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				return string.Format(StringTable.CachedString8013(), value);
			}
			return string.Empty;
		}

		public static string FormatThirdField(ManagerRow manager)
		{
			return FormatThirdField((manager?.IsColumn11Null() ?? true) ? string.Empty : manager.Column11);
		}

		public static string FormatFourthField(string value)
		{
			if (!string.IsNullOrEmpty(value))
			{
				return string.Format(StringTable.CachedString8014(), value);
			}
			return string.Empty;
		}

		/// <summary>
		/// The procedure's Subject wins when present; only an empty result falls back to the
		/// manager's Column41. For example, an empty Subject with Column41 "X" gives
		/// FormatFourthField("X"), and both missing gives an empty string.
		/// </summary>
		public static string ResolveSubject(ManagerRow manager, ManagerProcedureRow procedure)
		{
			string text = string.Empty;
			if (procedure != null && !procedure.IsSubjectNull() && !string.IsNullOrEmpty(procedure.Subject))
			{
				text = procedure.Subject;
			}
			if (string.IsNullOrEmpty(text) && manager != null && !manager.IsColumn41Null() && !string.IsNullOrEmpty(manager.Column41))
			{
				text = manager.Column41;
			}
			return FormatFourthField(text);
		}

		public static string BuildStatusText(RecordHelper.OwnershipType2 kind, DateTime date, string text)
		{
			// An unset date returns a fixed string at once, skipping the kind prefix and the text.
			if (date == default(DateTime))
			{
				return StringTable.CachedString8015();
			}
			StringBuilder stringBuilder = new StringBuilder();
			// The kinds fall into four prefix groups, and any unlisted kind gets the same prefix
			// as Private.
			switch (kind)
			{
			case RecordHelper.OwnershipType2.Private:
			case RecordHelper.OwnershipType2.Individual:
			case RecordHelper.OwnershipType2.Other:
				stringBuilder.Append(StringTable.CachedString8016());
				break;
			case RecordHelper.OwnershipType2.Federal:
			case RecordHelper.OwnershipType2.Municipal:
				stringBuilder.Append(StringTable.CachedString8017());
				break;
			case RecordHelper.OwnershipType2.Secondary:
			case RecordHelper.OwnershipType2.Regional:
			case RecordHelper.OwnershipType2.Primary:
			case RecordHelper.OwnershipType2.Foreign:
				stringBuilder.Append(StringTable.CachedString8018());
				break;
			case RecordHelper.OwnershipType2.Joint:
			case RecordHelper.OwnershipType2.Shared:
				stringBuilder.Append(StringTable.CachedString8019());
				break;
			default:
				stringBuilder.Append(StringTable.CachedString8016());
				break;
			}
			stringBuilder.AppendFormat(StringTable.CachedString8020(), date.ToShortDateString());
			// The hour is passed as a number, next to the date formatted with a separate
			// StringTable pattern.
			stringBuilder.AppendFormat(StringTable.CachedString8021(), date.Hour, date.ToString(StringTable.CachedString8022()));
			stringBuilder.AppendFormat(StringTable.CachedString8023(), text);
			return stringBuilder.ToString();
		}

		public static string BuildDecreeText(ManagerProcedureRow procedure, ContactRow contact = null)
		{
			RecordHelper.OwnershipType2 kind = RecordHelper.FindAssetType(procedure.ProcedureKindId, null);
			// The date is taken only when Column04 is not null. Otherwise default(DateTime) makes
			// BuildStatusText return its fixed string.
			DateTime date = ((!procedure.IsColumn04Null()) ? procedure.DateValue6 : default(DateTime));
			string text = string.Empty;
			// If no contact is supplied, the first contact stored under the procedure's
			// IdentifierValue2 is loaded. If there is none, the text stays empty.
			if (contact == null)
			{
				ContactRow firstContact = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts.FirstOrDefault();
				contact = firstContact;
			}
			if (contact != null)
			{
				// Null name parts become empty strings before joining, so a contact with missing
				// parts still yields text.
				text = TextUtils.JoinParts(string.Empty, contact.IsFirstPartNull() ? string.Empty : contact.FirstPart, contact.IsSecondPartNull() ? string.Empty : contact.SecondPart, contact.IsThirdPartNull() ? string.Empty : contact.ThirdPart, TextUtils.JoinMode.Standard);
			}
			return BuildStatusText(kind, date, text);
		}
	}

}
