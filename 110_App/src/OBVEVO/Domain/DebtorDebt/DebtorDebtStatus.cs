/*
 * Single member, Sold, fixed at three, so zero names no member.
 */
namespace OBVEVO.Domain.DebtorDebt
{
	public enum DebtorDebtStatus
	{
		Sold = 3,
	}
}
