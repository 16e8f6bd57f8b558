/*
 * Contract for a keyed value that carries view state flags.
 */
namespace Accounts
{
	public interface IEntityProperties
	{
		object Value { get; set; }
		string Key { get; set; }
		ViewFlags Flags { get; set; }
	}
}
