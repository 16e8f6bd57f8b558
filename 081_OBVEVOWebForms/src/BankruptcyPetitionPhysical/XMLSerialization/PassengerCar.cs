/*
 * A movable item with no fields beyond those of MovableBase.
 */
namespace OBVEVO.WebForms.BankruptcyPetitionPhysical.XMLSerialization
{
    public class PassengerCar : MovableBase
    {
    }
}
