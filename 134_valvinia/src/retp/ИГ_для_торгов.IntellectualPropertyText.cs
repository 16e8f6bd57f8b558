


/*
 * Builds the text for an item of exclusive intellectual property rights, choosing its form by
 * item.is_personal.
 */
namespace valvinia.retp
{
	public static partial class ИГ_для_торгов
	{

		static string получить_текст_для_исключительных_прав_на_результаты_интеллектуальной_собственности(dynamic item)
		{
			// Non-personal items return the raw name, while personal ones join the results of
			// three helper calls.
			return  
				(!item.is_personal) 
					? item.name
					: получить_текст_безопасно(item.name) + продан_ли_объект(item) + оставлен_ли_за_залоговым_кредитором(item);
		}

	}
	
}
