/*
 * Declares string keys for a subject, natural and legal persons, an address and name parts. As
 * const fields, their values are compiled into every caller.
 */
namespace App.Controls
{
	public class PartyFieldNames : global::PersonalPropertyReports.CustomFieldNames
	{
		public const string SubjectKey = "Subject";
		public const string NaturalPersonKey = "NaturalPerson";
		public const string LegalPersonKey = "LegalPerson";
		public const string AddressKey = "Address";
		public const string FirstNameKey = "FirstName";
		public const string MiddleNameKey = "MiddleName";
		public const string LastNameKey = "LastName";
		public const string NamesKey = "Names";

	}
}
