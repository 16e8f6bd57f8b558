namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Stake in a legal entity. Share holds the percentage as a number, for example 25.5 for 25.5
    /// %, whereas Share on property and vehicle objects is free text.
    /// </summary>
    public class SharesData
    {
        /// <summary>
        /// Организационно-правовая форма
        /// </summary>
        public string LegalForm { get; set; }

        /// <summary>
        /// Полное и сокращенное фирменное наименование юридического лица
        /// </summary>
        public string CompanyName { get; set; }

        /// <summary>
        /// Адрес
        /// </summary>
        public AddressType Address { get; set; }

        /// <summary>
        /// Размер уставного капитала
        /// </summary>
        public decimal AuthorizedCapital { get; set; }

        /// <summary>
        /// Доля (процент) участия должника в юридическом лице
        /// </summary>
        public decimal Share { get; set; }

        /// <summary>
        /// Документ, подтверждающий участие в юридическом лице
        /// </summary>
        public DocumentBasisType ParticipationBasis { get; set; }
    }
}
