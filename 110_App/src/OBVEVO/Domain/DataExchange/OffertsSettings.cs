namespace OBVEVO.Domain.DataExchange
{
    /// <summary>
    /// Настройки использования оферты в разных арбитражных управляющих
    /// </summary>
    public class OffertsSettings
    {
        /// <summary>
        /// Совершил акцепт в АУ Датамарт
        /// </summary>
        public bool AcceptedDatamart { get; set; }
        /// <summary>
        /// Совершил акцепт в АУ Банкротеч
        /// </summary>
        public bool AcceptedGaltenor { get; set; }
    }
}
