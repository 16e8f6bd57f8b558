namespace GARTARO.Domain
{
    /// <summary>
    /// Стадии МИ.
    /// </summary>
    public enum BiddingItemStages
    {
        /// <summary>
        /// Отсутствует.
        /// </summary>
        None,

        /// <summary>
        /// Инвентаризация.
        /// </summary>
        Inventory,

        /// <summary>
        /// Утратило.
        /// </summary>
        Miss,

        /// <summary>
        /// Выход на площадку.
        /// </summary>
        Exit,

        /// <summary>
        /// Определение условий продажи.
        /// </summary>
        DeterminationSaleTerms,

        /// <summary>
        /// Без торгов.
        /// </summary>
        WithoutBidding,

        /// <summary>
        /// Без торгов - определен покупатель.   
        /// </summary>
        BidderIdentifiedWithoutBidding,

        /// <summary>
        /// Продано.
        /// </summary>
        Sold,

        // ТОРГИ ИЗВЕЩЕНИЕ:

        /// <summary>
        /// Первый аукцион, заявки, извещение.
        /// </summary>
        FirstAuction,

        /// <summary>
        /// Первый аукцион завершен.
        /// </summary>
        FirstAuctionCompleted,

        /// <summary>
        /// Есть покупатель по результатам первых торгов.
        /// </summary>
        HasBidderOnFirstAuction,

        /// <summary>
        /// Повторный аукцион.
        /// </summary>
        RepeatAuction,

        /// <summary>
        /// Повторный аукцион завершен.
        /// </summary>
        RepeatAuctionCompleted,

        /// <summary>
        /// Есть покупатель по результатам повторных торгов.
        /// </summary>
        HasBidderOnRepeatAuction,

        /// <summary>
        /// Публичное предложение.
        /// </summary>
        PublicOffer,

        /// <summary>
        /// Публичное предложение завершено.
        /// </summary>
        PublicOfferCompleted,

        /// <summary>
        /// Есть покупатель по результатам публичного предложения.
        /// </summary>
        HasBidderOnPublicOffer
    }
}
