/*
 * Employment status, with Employable at zero and Pensioner at one.
 */
namespace OBVEVO.Domain.Debtor
{
	public enum EmployeeStatus
	{
		Employable = 0,
		Pensioner = 1
	}
}
