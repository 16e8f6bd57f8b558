/*
 * One selected participant in a notification: two strings and two flags, plus a string field.
 */
namespace OBVEVO.Model.Assembly
{
	public class ModelMeetingParticipantForMeetingNotification
	{
		public string наименованиеКредитора;
		public string адресКредитора;
		public bool являетсяСудом;
		public bool имеетПравоГолоса;
		public string судьяИмя;
	}
}
