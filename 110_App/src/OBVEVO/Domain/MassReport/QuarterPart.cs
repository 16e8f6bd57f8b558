/*
 * Quarter parts numbered zero to three, from First through Fourth.
 */
namespace OBVEVO.Domain.MassReport
{
	public enum QuarterPart
	{
		First = 0,
		Second,
		Third,
		Fourth
	}
}
