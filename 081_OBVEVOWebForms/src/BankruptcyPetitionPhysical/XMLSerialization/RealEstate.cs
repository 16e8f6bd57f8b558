namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Real estate part of the property list. Each kind of object has its own wrapper, and each
    /// wrapper is null unless set.
    /// </summary>
    public class RealEstate
    {
        /// <summary>
        /// Земельные участки
        /// </summary>
        public LandsList Lands { get; set; }


        /// <summary>
        /// Жилые дома
        /// </summary>
        public HousesList Houses { get; set; }

        /// <summary>
        /// Квартиры
        /// </summary>
        public ApartmentsList Apartments { get; set; }


        /// <summary>
        /// Гаражи
        /// </summary>
        public GaragesList Garages { get; set; }

        /// <summary>
        /// Прочие объекты недвижимости
        /// </summary>
        public OtherRealEstatesList OtherRealEstates { get; set; }

    }
}
