/*
 * Byte-backed certificate kinds, from None at zero through Legacy at six, without gaps.
 */
namespace OBVEVO.Domain.PassportDocument
{
	public enum CertificateType : byte
	{
		None = 0,
		Birth = 1,
		Adoption = 2,
		Marriage = 3,
		Divorce = 4,
		DeathSpouse = 5,
		Legacy = 6,
	}
}
