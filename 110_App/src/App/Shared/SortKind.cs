/*
 * Internal sort orders in which each ordering is followed by its reversed variant, except Amount.
 */
namespace App.Shared
{
	internal enum SortKind
	{
		Default = 0,
		DefaultReversed = 1,
		Name = 2,
		NameReversed = 3,
		Date = 4,
		DateReversed = 5,
		Amount = 6
	}
}
