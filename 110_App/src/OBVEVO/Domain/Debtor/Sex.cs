/*
 * Two values, stored explicitly as zero and one.
 */
namespace OBVEVO.Domain.Debtor
{
	public enum Sex
	{
		Women = 0,
		Men = 1
	}
}
