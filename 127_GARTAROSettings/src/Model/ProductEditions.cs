/*
 * Lists the product editions, with explicit values from 0 to 3.
 */
namespace GARTARO.Settings.Model
{
	public enum ProductEditions	{ Lite = 0, Pro = 1, ProPlus = 2, Enterprise = 3 }
}
