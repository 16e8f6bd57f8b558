/*
 * Empty abstract base through which DecisionInfo holds its court decision; CourtDecisionMessage is
 * the concrete type.
 */
namespace Efrsb.Messages
{
	public abstract class CourtDecisionBase
	{
	}
}
