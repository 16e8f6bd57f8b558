/*
 * Turns one recipient plus the manager row into a DeliveryDetails record for registered mail.
 * Three public builders cover a search contact, a person row and a printed meeting member. They
 * set the same fixed fields, including registered category, NO_RETURN true and manager.Column25 as
 * the return address, and differ only in the address source, recipient name, recipient type and
 * INN. Every recipient address passes through NormalizeAddress, except when a contact has no
 * usable address, which yields null.
 */
using App.Resources;
using OBVEVO.Domain.CreditorMeetings.Delivery;
using OBVEVO.Domain.CreditorMeetings.Document;
using OBVEVO.Domain.Search;
using System;
using System.Text.RegularExpressions;

namespace App.Shared
{
	public static class DeliveryDetailsFactory
    {
		public static DeliveryDetails BuildContactDelivery(ContactSearchResult contact, global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
		{
			// A contact is a company only when ContactType equals StringTable.CompanyContactType
			// under ordinal, case-sensitive string equality; any other value, null included, gives
			// Individual.
			var isCompany = contact.ContactType == StringTable.CompanyContactType();

			// Only the contact builder fills INN; the person and member builders leave it null.
			return new DeliveryDetails
			{
				FILE_NAME = null,
				ADDRESSLINE_TO = DeliveryDetailsFactory.GetContactAddress(contact),
				RECIPIENT_TYPE = (isCompany) ? RecipientType.Company : RecipientType.Individual,
				RECIPIENT = contact.Title,
				LETTER_REG_NUMBER = null,
				MAILCATEGORY = MailCategory.Registered,
				ADDRESSLINE_RETURN = manager.Column25,
				SNILS = null,
				INN = contact.INN,
				KPP = null,
				LETTER_TITLE = null,
				WOMAILRANK = false,
				ADDITIONAL_INFO = null,
				LETTER_COMMENT = null,
				NOTIFICATIONTYPE = null,
				SENDERCOMMENT = null,
				NO_RETURN = true,
				M4D_REFERENCE = null,
				M4D_INFO = null
			};
		}

		public static DeliveryDetails BuildPersonDelivery(global::CreditorRegistry.PersonDataSet.PersonRow person, global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
		{
			return new DeliveryDetails()
			{
				FILE_NAME = null,
				ADDRESSLINE_TO = DeliveryDetailsFactory.NormalizeAddress(person.Address),
				RECIPIENT_TYPE = RecipientType.Individual,
				RECIPIENT = person.FullName,
				LETTER_REG_NUMBER = null,
				MAILCATEGORY = MailCategory.Registered,
				ADDRESSLINE_RETURN = manager.Column25,
				SNILS = null,
				INN = null,
				KPP = null,
				LETTER_TITLE = null,
				WOMAILRANK = false,
				ADDITIONAL_INFO = null,
				LETTER_COMMENT = null,
				NOTIFICATIONTYPE = null,
				SENDERCOMMENT = null,
				NO_RETURN = true,
				M4D_REFERENCE = null,
				M4D_INFO = null
			};

		}
		public static DeliveryDetails BuildMemberDelivery(PrintMemberInfo member, global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
		{
			return new DeliveryDetails()
			{
				FILE_NAME = null,
				ADDRESSLINE_TO = NormalizeAddress(member.Address),
				RECIPIENT_TYPE = RecipientType.Individual,
				RECIPIENT = member.FullName,
				LETTER_REG_NUMBER = null,
				MAILCATEGORY = MailCategory.Registered,
				ADDRESSLINE_RETURN = manager.Column25,
				SNILS = null,
				INN = null,
				KPP = null,
				LETTER_TITLE = null,
				WOMAILRANK = false,
				ADDITIONAL_INFO = null,
				LETTER_COMMENT = null,
				NOTIFICATIONTYPE = null,
				SENDERCOMMENT = null,
				NO_RETURN = true,
				M4D_REFERENCE = null,
				M4D_INFO = null
			};
		}

		/// <summary>
		/// Returns the address unchanged when the prefix pattern finds no match, and otherwise
		/// replaces every match with AddressReplacement. A null address makes Regex.Match throw
		/// ArgumentNullException.
		/// </summary>
		private static string NormalizeAddress(string address)
		{
			if (!Regex.Match(address, StringTable.AddressPrefixPattern()).Success)
			{
				return address;
			}
			return Regex.Replace(address, StringTable.AddressPrefixPattern(), StringTable.AddressReplacement());
		}
		/// <summary>
		/// Prefers the correspondence address and falls back to AddressF; when both are null, empty
		/// or whitespace, it returns null. A chosen address is normalized, while the null result is
		/// passed on as is.
		/// </summary>
		private static string GetContactAddress(ContactSearchResult contact)
		{
			if (!string.IsNullOrWhiteSpace(contact.СorrespondenceAddress))
			{
				return DeliveryDetailsFactory.NormalizeAddress(contact.СorrespondenceAddress);
			}
			else if (!string.IsNullOrWhiteSpace(contact.AddressF))
			{
				return DeliveryDetailsFactory.NormalizeAddress(contact.AddressF);
			}
			return null;
		}
    }
}
