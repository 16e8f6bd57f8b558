/*
 * Sort directions: None is zero, Ascending one and Descending two.
 */
namespace OBVEVO.Domain.MassReport
{
	public enum SortMode
	{
		None,
		Ascending,
		Descending
	}
}
