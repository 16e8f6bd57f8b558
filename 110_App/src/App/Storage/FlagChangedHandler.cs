/*
 * Callback delegate that receives one boolean; IStatement attaches and detaches these.
 */
namespace App.Storage
{
	public delegate void FlagChangedHandler(bool p0);
}
