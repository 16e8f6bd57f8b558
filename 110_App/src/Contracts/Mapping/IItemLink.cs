/*
 * Name-fields contract that also points at a settable labelled target.
 */
using App.Grid;

namespace Contracts.Mapping
{
	public interface IItemLink : INameFields
	{
		ILabelled Target { get; set; }
	}
}
