/*
 * Exposes a person's passport info as a read-only property.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface INaturalPersonPassported
	{
		INaturalPersonPassportInfo Passport { get; }
	}
}
