/*
 * Three implicit statuses, from WereNotSent at zero through AnObjectionHasBeenSent at two.
 */
namespace OBVEVO.Domain.Registry
{
	public enum ReviewSentStatuses
	{
		WereNotSent,
		FeedbackSent,
		AnObjectionHasBeenSent
	}
}
