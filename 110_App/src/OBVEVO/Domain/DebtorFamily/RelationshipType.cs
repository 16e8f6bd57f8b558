/*
 * Short-backed relation kinds; the two unknown variants take the negative values -2 and -1.
 */
namespace OBVEVO.Domain.DebtorFamily
{
    public enum RelationshipType : short
    {
        UnknownHeir = -2,
        UnknownDependent = -1,
        None = 0,
        Child = 1,
        Spouse = 2
    }
}
