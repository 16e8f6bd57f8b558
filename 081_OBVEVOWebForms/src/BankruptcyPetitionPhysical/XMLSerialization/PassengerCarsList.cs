/*
 * Wraps a PassengerCar array; Movable.PassengerCars holds this wrapper.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class PassengerCarsList
    {
        public PassengerCar[] PassengerCarList { get; set; }
    }
}
