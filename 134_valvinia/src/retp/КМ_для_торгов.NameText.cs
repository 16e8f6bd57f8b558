/*
 * Gives a row's name as text, with a null name becoming an empty string.
 */
using System.Web;

using Npgsql;
using System.Diagnostics.Eventing.Reader;

namespace valvinia.retp
{
	public partial class КМ_для_торгов
	{
		static string получить_текст_наименования(dynamic itemListRow)
		{
			// The name member is bound at runtime and must convert to string.
			return (string.IsNullOrEmpty(itemListRow.name) ? string.Empty : itemListRow.name);
		}
	}
}
