using System.Collections.Generic;

namespace Interop.Elrolor.Clients
{
	/// <summary>
	/// Contract implemented by Client. Null text arguments are sent as empty parameters.
	/// </summary>
	public interface IClient
	{
		/// <summary>
		/// Получить новые сообщения
		/// </summary>
		/// <param name="ИНН">ИНН должника</param>
		/// <param name="ОГРН">ОГРН должника</param>
		/// <param name="СНИЛС">СНИЛС должника</param>
		/// <returns></returns>
		List<PlainMessage> GetNewMessages(
			string ИНН,
			string ОГРН,
			string СНИЛС,
			int revision_greater_than = 0,
			int limit = 0);

		Dictionary<string, List<ProcedurePlainMessage>> GetNewMessages2(List<Запрос_сообщений_по_должнику> запросы, int limit = 0);

		/// <summary>
		/// Получить процедуры для АУ
		/// </summary>
		/// <param name="ИНН">ИНН АУ</param>
		/// <param name="regnum">Рег. номер АУ</param>
		/// <returns></returns>
		List<Процедура> Процедуры_для_АУ(string ИНН, string regnum, string doNotUseDatamart = null);

		List<СРО> Список_СРО_АУ();

		/// <summary>
		/// The search string may be a surname, first name, patronymic, INN or registration number.
		/// The null default is sent as an empty query.
		/// </summary>
		List<АУ> АУ_по_строке_поиска(string фамилия_или_имя_или_отчество_или_инн_или_рег_номер = null);

		MessageRow Получить_сообщение_по_номеру(string number);
	}
}
