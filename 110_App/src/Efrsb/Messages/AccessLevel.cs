/*
 * Access levels that rise from Denied at zero to Admin at three.
 */
namespace Efrsb.Messages
{
	public enum AccessLevel
	{
		Denied = 0,
		Read = 1,
		Write = 2,
		Admin = 3
	}
}
