/*
 * Five ordered levels, Level0 through Level4, with underlying values 0 to 4.
 */
namespace App.Core2
{
	public enum Priority
	{
		Level0,
		Level1,
		Level2,
		Level3,
		Level4
	}
}
