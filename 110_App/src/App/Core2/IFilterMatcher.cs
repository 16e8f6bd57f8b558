/*
 * Predicate contract: Matches reports whether a given object satisfies the filter.
 */
namespace App.Core2
{
	public interface IFilterMatcher
	{
		bool Matches(object p0);
	}
}
