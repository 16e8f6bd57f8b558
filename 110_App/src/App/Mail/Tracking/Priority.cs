/*
 * Internal priority with three levels, zero to two, rising from Normal to Critical.
 */
namespace App.Mail.Tracking
{
	internal enum Priority
	{
		Normal = 0,
		Elevated = 1,
		Critical = 2
	}
}
