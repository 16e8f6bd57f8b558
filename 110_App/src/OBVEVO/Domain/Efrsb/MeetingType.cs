/*
 * Creditor is one; Committee, Worker and ParticipantsBuilding follow implicitly as two, three and
 * four.
 */
namespace OBVEVO.Domain.Efrsb
{
	public enum MeetingType
	{
		None = 0,
		Creditor = 1,
		Committee,
		Worker,
		ParticipantsBuilding
	}
}
