/*
 * Processing steps numbered zero to eleven without gaps, with Unspecified at -1, outside that
 * range.
 */
namespace App.Mail.Tracking
{
	public enum ProcessingStep
	{
		Unspecified = -1,
		Initial = 0,
		Validated = 1,
		Prepared = 2,
		Submitted = 3,
		Acknowledged = 4,
		Approved = 5,
		Rejected = 6,
		Archived = 7,
		Cancelled = 8,
		Queued = 9,
		Dispatched = 10,
		Completed = 11
	}
}
