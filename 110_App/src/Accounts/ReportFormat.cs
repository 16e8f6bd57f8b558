/*
 * Report output kinds, numbered zero to three without gaps.
 */
namespace Accounts
{
	public enum ReportFormat
	{
		Pdf = 0,
		PdfCompressed = 1,
		Word = 2,
		WordTemplate = 3
	}
}
