namespace OBVEVO.Domain.Biddings
{
    /// <summary>
    /// Форма торгов, под кодами, которые получает форма публикации ЕФРСБ ("Открытый аукцион" 0,
    /// "Публичное предложение" 4).
    /// </summary>
    public enum BiddingType
    {
        Open = 0,
        PublicOffer = 4
    }
}
