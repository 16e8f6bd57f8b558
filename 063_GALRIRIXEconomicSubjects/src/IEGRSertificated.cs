/*
 * Exposes certificate and exclusion records as read-only properties; their fields are changed
 * through the returned objects.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IEGRSertificated
	{
		IEGRSertificateInfo EGRSertificate { get; }
		IEGRExclusionInfo EGRExclusion { get; }
	}
}
