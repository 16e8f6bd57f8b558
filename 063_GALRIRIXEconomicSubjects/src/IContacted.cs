/*
 * An owner of contacts that lists them and adds a new one of a given contact type.
 */
using System.Collections;

namespace GALRIRIX.Economic.Subjects
{
	public interface IContacted
	{
		IList Contacts { get; }
		IContactInfo AddContactInfo(IContactType ct); 
	}
}
