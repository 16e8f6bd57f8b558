namespace GARTARO.Domain
{
    /// <summary>
    /// Категории МИ.
    /// </summary>
    public enum BiddingItemCategories
    {
        /// <summary>
        /// Отсутствует.
        /// </summary>
        None,

        /// <summary>
        /// Недвижимое имущество.
        /// </summary>
        Immovable,

        /// <summary>
        /// Движимое имущество.
        /// </summary>
        Movable,

        /// <summary>
        /// Оборудование.
        /// </summary>
        Equipment,

        /// <summary>
        /// Ценные бумаги.
        /// </summary>
        Securities,

        /// <summary>
        /// Дебиторская задолженность.
        /// </summary>
        DebtorDebts,

        /// <summary>
        /// Прочее.
        /// </summary>
        Other
    }
}
