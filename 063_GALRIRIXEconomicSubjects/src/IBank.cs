/*
 * A bank is a legal person with a postal address, a legal-person name and read-only bank info.
 */
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBank : ILegalPerson, IPostAddressed, ILegalPersonName
	{ 
		IBankInfo BankInfo {get;}
	}
}
