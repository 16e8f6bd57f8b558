/*
 * Exposes a single string name through GetName.
 */
using System.Runtime.CompilerServices;

namespace App.Core2
{
	public interface INamedValue
	{
		[SpecialName]
		string GetName();
	}
}
