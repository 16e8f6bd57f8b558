/*
 * Declares a single parameterless Execute operation.
 */
namespace App.Core2
{
	public interface IActionable
	{
		void Execute();
	}
}
