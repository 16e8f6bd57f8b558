/*
 * Measure outcomes from zero to three, with None first as the default.
 */
namespace OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
{
	public enum MeasureResult
	{
		None,
		Realized,
		NotRealized,
		PartiallyRealized
	}
}
