/*
 * Looks up letter tracking data by its track number string.
 */
using OBVEVO.Domain.Mail.RPSS;

namespace App.Mail.Tracking
{
	public interface ILetterTrackingService
	{
		LetterTracking GetTracking(string trackNumber);
	}
}
