/*
 * Meeting details for a notification, held entirely as public string fields with no parsing or
 * validation. Dates, times, addresses and the agenda text arrive already formatted and are passed
 * through unchanged, so their format depends on whoever fills them.
 */
namespace OBVEVO.Model.Assembly
{
	public class ModelMeetingForMeetingNotification
	{
		public string формаСобрания;
		public string датаСобрания;
		public string времяНачалаСобрания;
		public string датаРегистрации;
		public string времяНачалаРегистрации;
		public string времяОкончанияРегистрации;
		public string повесткаСобрания;
		public string адресОзнакомленияСДокументами;
		public string адресСобрания;
		public string датаОзнакомленияСДокументами;
		public string времяНачалаОзнакомленияСДокументами;
		public string времяОкончанияОзнакомленияСДокументами;
		public string датаОзнакомленияСРешениями;
		public string адресОзнакомленияСРешениями;
		public string времяНачалаОзнакомленияСРешениями;
		public string времяОкончанияОзнакомленияСРешениями;
		/// <summary>
		/// Even the agenda question count is a string rather than a number.
		/// </summary>
		public string количествоВопросовВПовестке;
	}
}
