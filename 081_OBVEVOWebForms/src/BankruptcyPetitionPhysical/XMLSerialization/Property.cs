namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Состав имущества
    /// </summary>
    public class Property
    {
        /// <summary>
        /// Недвижимое имущество
        /// </summary>
        public RealEstate RealEstate { get; set; }

        /// <summary>
        /// Движимое имущество
        /// </summary>
        public Movable MovableProperty { get; set; }

        /// <summary>
        /// Счета в банках и кредитных организациях
        /// </summary>
        public BankAccountsList BankAccounts { get; set; }

        /// <summary>
        /// Акции и доли в ООО, АО и иных юридических лицах
        /// </summary>
        public SharesList Shares { get; set; }

        /// <summary>
        /// Прочие ценные бумаги
        /// </summary>
        public OtherSecuritiesList OtherSecurities { get; set; }

        /// <summary>
        /// Наличные денежные средства и вклады, хранящиеся в ценных бумагах
        /// </summary>
        public CashAndValuablesList CashAndValuables { get; set; }
    }
}
