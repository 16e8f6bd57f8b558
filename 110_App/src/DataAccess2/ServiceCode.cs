/*
 * Internal service result codes with explicit, non-contiguous values from one to eighteen.
 */
namespace DataAccess2
{
	internal enum ServiceCode
	{
		Ok = 1,
		Warning = 2,
		Error = 5,
		Timeout = 6,
		Cancelled = 8,
		Unauthorized = 14,
		NotFound = 17,
		Conflict = 18
	}
}
