/*
 * Records whether feedback or an objection was sent; None is default.
 */
namespace OBVEVO.Domain.CreditorClaim
{
    public enum ClaimReviewSent
    {
        None, FeedbackSent,  AnObjectionHasBeenSent
    }
}
