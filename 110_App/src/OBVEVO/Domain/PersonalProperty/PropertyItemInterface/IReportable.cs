/*
 * Supplies a single string for reports through GetReportString.
 */
namespace OBVEVO.Domain.PersonalProperty.PropertyItemInterface
{
	public interface IReportable
	{
		string GetReportString();		
	}
}
