/*
 * Abstraction over the bank directory client. It searches banks and their branches by text, lists
 * major Russian banks, and matches banks by names. It also saves and fetches creditor bank details
 * keyed by INN, OKATO region and contract number.
 */
using System.Collections.Generic;


namespace gartaro.valvinia.rbnk
{
	public interface IClient
	{
		Кредитная_организация[] Найти_банки_по_строке_поиска(string query_text, int limit = 0);
		Кредитная_организация[] Получить_список_крупных_банков_РФ();
		Кредитная_организация[] Найти_филиалы_банка_по_строке_поиска(string query_text, string inn, int limit = 0);
		Dictionary<string, Кредитная_организация_с_филиалом> Найти_банки_по_наименованиям(string[] наименования_банков);
		bool Сохранить_реквизиты_банка_кредитора(string inn, string region_okato, string contract_number, string account_number, string filial_name, string debtor_inn = null, string use_test_time = null);
		Результат_запроса_реквизитов_банка_кредитора Получить_реквизиты_банка_кредитора(string inn, string region_okato, string contract_number, string debtor_inn);
	}
}
