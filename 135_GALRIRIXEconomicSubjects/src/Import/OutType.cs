/*
 * Holds the string tags that cell parsers return from Type to say which kind of item they fill;
 * each value is spelled the same as its constant's name.
 */
using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	public class OutType :OutTypeBase
	{
		public const string Subject = "Subject";
		public const string NaturalPerson = "NaturalPerson";
		public const string LegalPerson = "LegalPerson";
		public const string Address = "Address";
		public const string FirstName = "FirstName";
		public const string MiddleName = "MiddleName";
		public const string LastName = "LastName";
		public const string Names = "Names";
	}
}
