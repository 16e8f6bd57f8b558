/*
 * Callback delegate that receives a sender object and a ProgressState value.
 */
namespace App.Core2
{
	public delegate void ItemHandler(object p0, ProgressState p1);
}
