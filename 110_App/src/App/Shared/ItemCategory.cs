/*
 * Transfer and Payment share the value 3, so they compare equal.
 */
namespace App.Shared
{
	public enum ItemCategory
	{
		Guarantee = 11,
		Pledge = 13,
		Deposit = 1,
		Withdrawal = 2,
		Transfer = 3,
		Salary = 10,
		Payment = 3
	}
}
