/*
 * Tree node contract: enumerate children, run, reset, or produce a copy.
 */
using System.Collections;
using System.Runtime.CompilerServices;

namespace App.Core2
{
	public interface INode
	{
		[SpecialName]
		IEnumerable GetChildren();

		void Run();

		void Reset();

		INode Copy();
	}
}
