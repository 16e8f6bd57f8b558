namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    /// <summary>
    /// Движимое имущество
    /// </summary>
    public class Movable
    {
        /// <summary>
        /// Легковые автомобили
        /// </summary>
        public PassengerCarsList PassengerCars { get; set; }

        /// <summary>
        /// Грузовые автомобили
        /// </summary>
        public TrucksList Trucks { get; set; }

        /// <summary>
        /// Сельскохозяйственная техника
        /// </summary>
        public AgriculturalsList Agriculturals { get; set; }

        /// <summary>
        /// Водный транспорт
        /// </summary>
        public WatersList Waters { get; set; }

        /// <summary>
        /// Мототранспортные средства
        /// </summary>
        public MotocyclesList Motorcycles { get; set; }

        /// <summary>
        /// Самоходные машины и воздушные суда
        /// </summary>
        public AirsList Airs { get; set; }

        /// <summary>
        /// Прочие транспортные средства
        /// </summary>
        public OtherVehiclesList OtherVehicles { get; set; }

    }
}
