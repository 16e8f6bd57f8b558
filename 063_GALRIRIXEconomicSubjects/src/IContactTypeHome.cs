/*
 * Creates contact types inside a transaction and lists the existing ones.
 */
using System.Collections;

using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects
{
	public interface IContactTypeHome : IHome
	{
		IContactType AddContactType(ITransaction t);

		IList ContactTypes { get; }
	}
}
