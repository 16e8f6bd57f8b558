/*
 * Outcome codes zero to three: two success variants followed by two failure variants.
 */
namespace Efrsb.Messages
{
	public enum ResultCode
	{
		Success = 0,
		SuccessWithWarning = 1,
		Failure = 2,
		FailureWithRetry = 3
	}
}
