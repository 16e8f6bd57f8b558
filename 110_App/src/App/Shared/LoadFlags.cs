/*
 * Lazy, Eager and Cached are distinct powers of two: one, two and four.
 */
namespace App.Shared
{
	public enum LoadFlags
	{
		Lazy = 1,
		Eager = 2,
		Cached = 4
	}
}
