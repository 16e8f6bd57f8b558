
/*
 * One voting option's result row; vote counts and claim sums are stored as strings.
 */
namespace OBVEVO.Model.Assembly
{
	public class VoteResult
	{
		public string НазваниеВарианта { get; set; }
		public string ЗначениеОтвета { get; set; }
		public string КоличествоГолосов { get; set; }
		public string ТребованияСумма { get; set; }
	}
}
