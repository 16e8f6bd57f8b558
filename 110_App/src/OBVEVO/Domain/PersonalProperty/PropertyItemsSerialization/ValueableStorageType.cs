/*
 * Two storage places: Address is zero and BankDepositBox is one.
 */
namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
	public enum ValueableStorageType
	{
		Address,
		BankDepositBox
	}
}
