/*
 * Phase1 starts at 1, so default(PhaseCode) is 0, which matches no member.
 */
namespace App.Data4
{
	internal enum PhaseCode
	{
		Phase1 = 1,
		Phase2,
		Phase3,
		Phase4
	}
}
