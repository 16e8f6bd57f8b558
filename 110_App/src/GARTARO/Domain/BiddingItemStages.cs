/*
 * The stages take implicit values in declaration order, from None at 0 through
 * HasBidderOnPublicOffer at 16, so inserting a member renumbers every later one.
 */
namespace GARTARO.Domain
{
    public enum BiddingItemStages
    {
        None,
        Inventory,
        Miss,
        Exit,
        DeterminationSaleTerms,
        WithoutBidding,
        BidderIdentifiedWithoutBidding,
        Sold,
        FirstAuction,
        FirstAuctionCompleted,
        HasBidderOnFirstAuction,
        RepeatAuction,
        RepeatAuctionCompleted,
        HasBidderOnRepeatAuction,
        PublicOffer,
        PublicOfferCompleted,
        HasBidderOnPublicOffer
    }
}
