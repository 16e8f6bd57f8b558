/*
 * Read-only numbering settings kept separately for incoming and outcoming items.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IFullNumberingSettings
	{
        INumberingSettings IncomingNumberingSettings { get; }
        INumberingSettings OutcomingNumberingSettings { get; }
	}
}
