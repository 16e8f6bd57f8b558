/*
 * Premise kinds from None at zero through Storeroom at five, explicit and without gaps.
 */
namespace OBVEVO.Domain.RegistryBuilding.Premise
{
	public enum PremiseTypeEnum
	{
		None = 0,
		Flat = 1,
		Room = 2,
		NonResidential = 3,
		ParkingSpace = 4,
		Storeroom = 5
	}
}
