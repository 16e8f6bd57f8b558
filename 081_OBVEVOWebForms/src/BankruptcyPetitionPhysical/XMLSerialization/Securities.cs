namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Holding of other securities. TotalValue is stored separately; nothing here computes it as
    /// Quantity × NominalValue, for example 10 × 1000 = 10000.
    /// </summary>
    public class Securities
    {
        /// <summary>
        /// Эмитент
        /// </summary>
        public string Issuer { get; set; }

        /// <summary>
        /// Количество
        /// </summary>
        public int Quantity { get; set; }

        /// <summary>
        /// Вид ценных бумаг
        /// </summary>
        public string SecurityType { get; set; }

        /// <summary>
        /// Номинальная стоимость
        /// </summary>
        public decimal NominalValue { get; set; }

        /// <summary>
        /// Общая стоимость
        /// </summary>
        public decimal TotalValue { get; set; }
    }
}
