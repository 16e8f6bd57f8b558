/*
 * Name-fields contract that also carries a settable content string.
 */
using App.Grid;

namespace Contracts.Mapping
{
	public interface IContentLink : INameFields
	{
		string Content { get; set; }
	}
}
