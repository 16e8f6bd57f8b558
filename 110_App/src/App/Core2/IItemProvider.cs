/*
 * Supplies a new INode session and an IClock context to callers.
 */
using App.CreditorDemands;
using System.Runtime.CompilerServices;

namespace App.Core2
{
	public interface IItemProvider
	{
		INode CreateSession();

		[SpecialName]
		IClock GetContext();
	}
}
