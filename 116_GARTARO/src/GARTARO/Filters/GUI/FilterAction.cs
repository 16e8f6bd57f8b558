/*
 * Lists the filter operations NewFilter, ChangeFilter and CloneFilter, fixed at 0 to 2.
 */
namespace GARTARO.Filters.GUI
{
	public enum FilterAction{
		NewFilter = 0,
		ChangeFilter = 1,
		CloneFilter = 2
	}
}
