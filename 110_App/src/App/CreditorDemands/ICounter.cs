/*
 * Exposes a count as both int and long, and increments it per string key.
 */
namespace App.CreditorDemands
{
	public interface ICounter
	{
		int Count { get; }
		long LongCount { get; }
		void Increment(string key);
	}
}
