/*
 * Converts between a class entity type and FamilyMember, optionally filling a target that the
 * caller supplies.
 */
namespace DataAccess2
{
	public interface IEntityConverter<TEntity> where TEntity : class, new()
	{
		FamilyMember ConvertTo(TEntity entity, FamilyMember target = null);
		TEntity ConvertFrom(FamilyMember member, TEntity target = null);
	}
}
