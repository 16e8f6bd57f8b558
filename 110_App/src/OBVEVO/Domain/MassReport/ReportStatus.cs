/*
 * The negative states -10 and -1 come before None; Stored through CreditorSent run from one to
 * five.
 */
namespace OBVEVO.Domain.MassReport
{
	public enum ReportStatus
	{
		BackgroundProcessing = -10,
		Unsentable = -1,
		None = 0,
		Stored = 1, 
		Ready = 2,
		Approved = 3,
		Sent = 4,
		CreditorSent = 5
	}
}
