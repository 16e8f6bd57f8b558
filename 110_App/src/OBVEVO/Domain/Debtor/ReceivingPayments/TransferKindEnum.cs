/*
 * Three implicit values: ThirdPerson is zero, CashForDebtor one and PermissonFund two.
 */
namespace OBVEVO.Domain.Debtor.ReceivingPayments
{
	public enum TransferKindEnum
	{		
		ThirdPerson,		
		CashForDebtor,
		PermissonFund
	}
}
