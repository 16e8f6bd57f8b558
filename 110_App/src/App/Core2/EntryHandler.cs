/*
 * Delegate type for callbacks that receive a single ResultArgs value.
 */
namespace App.Core2
{
	public delegate void EntryHandler(ResultArgs p0);
}
