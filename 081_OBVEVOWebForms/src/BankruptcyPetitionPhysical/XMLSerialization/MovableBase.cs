namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Shared fields of every vehicle type; the seven subclasses add nothing. Year is text, not a
    /// number. Price holds what Value holds in ImmovableBase, so code handling both kinds reads two
    /// different names. Price is 0 when unset.
    /// </summary>
    public class MovableBase
    {
        /// <summary>
        /// Марка
        /// </summary>
        public string Brand { get; set; }

        /// <summary>
        /// Модель
        /// </summary>
        public string Model { get; set; }

        /// <summary>
        /// Год выпуска
        /// </summary>
        public string Year { get; set; }

        /// <summary>
        /// VIN
        /// </summary>
        public string VIN { get; set; }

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
        /// Стоимость, по которой имущество учтено в последнем бухгалтерском балансе, руб.
        /// </summary>
        public decimal Price { get; set; }

        /// <summary>
        /// Залогодержатель
        /// </summary>
        public MortgageHolderType MortgageHolder { get; set; }
    }
}
