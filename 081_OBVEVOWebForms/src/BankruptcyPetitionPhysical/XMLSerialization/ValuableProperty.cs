namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Cash, deposit or other valuable. Type and StorageType are free text, so any value is
    /// accepted. StorageAddress stays null unless set, and Amount is 0 when unset.
    /// </summary>
    public class ValuableProperty
    {
        /// <summary>
        /// Тип
        /// </summary>
        public string Type { get; set; }

        /// <summary>
        /// Название банка или ...
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Сумма (оценка), руб
        /// </summary>
        public decimal Amount { get; set; }

        /// <summary>
        /// Тип хранения хранения(наличные, вклад и т.п.)
        /// </summary>
        public string StorageType { get; set; }

        /// <summary>
        /// Адрес банка (Вклад)
        /// </summary>
        public AddressType StorageAddress { get; set; }

        /// <summary>
        /// Залогодержатель/владелец
        /// </summary>
        public MortgageHolderType MortgageHolder { get; set; }
    }
}
