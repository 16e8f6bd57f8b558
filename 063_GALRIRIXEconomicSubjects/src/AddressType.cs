/*
 * Names three address kinds with explicit values 1 to 3, so zero matches no member.
 */
namespace GALRIRIX.Economic.Subjects
{
	public enum AddressType
	{
		Post = 1,
		Legal = 2,
		Real = 3
	}
}
