/*
 * Creation outcomes numbered implicitly: None is zero, Confirmed one and Unconfirmed two.
 */
namespace OBVEVO.Domain.MassPayment
{
	public enum MassPaymentCreatingOutcomeType
	{		
		None,		
		Confirmed,		
		Unconfirmed
	}
}
