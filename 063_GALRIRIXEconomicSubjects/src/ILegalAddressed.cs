/*
 * Exposes a read-only legal address for its owner.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
	public interface ILegalAddressed
	{
		IAddress LegalAddress { get; }
	}
}
