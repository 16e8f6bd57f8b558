namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Shared fields of every real estate object. Land, House, Apartment, Garage and
    /// OtherRealEstate add nothing, so a field added here reaches all five. Share is free text, not
    /// a number. Area and Value are 0 when not set.
    /// </summary>
    public class ImmovableBase
    {
        /// <summary>
        /// Сведения об объекте недвижимого имущества
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Вид права, на котором должнику принадлежит объект
        /// </summary>
        public string OwnershipType { get; set; }

        /// <summary>
        /// Доля в праве
        /// </summary>
        public string Share { get; set; }

        /// <summary>
        /// Сособственники, совместно пользующиеся имуществом
        /// </summary>
        public string OtherOwners { get; set; }

        /// <summary>
        /// Местонахождение
        /// </summary>
        public AddressType Address { get; set; }


        /// <summary>
        /// Площадь
        /// </summary>
        public decimal Area { get; set; }


        /// <summary>
        /// Основание приобретения
        /// </summary>
        public DocumentBasisType AcquisitionBasis { get; set; }

        /// <summary>
        /// Стоимость, по которой имущество учтено в последнем бухгалтерском балансе, руб.
        /// </summary>
        public decimal Value { get; set; }

        /// <summary>
        /// Залогодержатель
        /// </summary>
        public MortgageHolderType MortgageHolder { get; set; }
    }
}
