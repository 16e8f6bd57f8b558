/*
 * Named contact type held in memory. The default name is an empty string.
 */
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for ContactType.
	/// </summary>
	public class ContactType : IContactType, IName
	{

		private string name;
		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		public ContactType()
		{
			name = "";
		}

		public ContactType(string n)
		{
			name = n;
		}
	}
}
