/*
 * Client for a bank and branch directory service at base_url/api-gartaro.php, where the action
 * query parameter selects the operation. Search methods build GET URLs with URL-encoded arguments
 * and return the results array of the reply. The name lookup posts a JSON array, and the save
 * method posts a form-encoded body. The reply classes form an inheritance chain from basic
 * requisites to a bank with its branch, each level adding fields to the one before.
 */
using System;
using System.Net;
using System.Web.Script.Serialization;
using System.Collections.Generic;

namespace gartaro.valvinia.rbnk //Справочник банков и филиалов
{
	public class Базовые_реквизиты_кредитной_организации
	{
		public String Наименование;
		public String БИК;
		public String Корреспондентский_счет;
	}

	public class Филиал_кредитной_организации: Базовые_реквизиты_кредитной_организации
	{
		public String КПП;
		public String Адрес;
	}

	public class Кредитная_организация: Филиал_кредитной_организации
	{
		public String ИНН;
		public String ОГРН;
		public String Руководитель;
	}

	public class Кредитная_организация_с_филиалом : Кредитная_организация
	{
		public Филиал_кредитной_организации Филиал;
	}

	public class Реквизиты_для_погашения_требований_кредитора : Базовые_реквизиты_кредитной_организации
	{
		public String Наименование_филиала;
		public String Расчетный_счет;
	}

	public class Результат_запроса_реквизитов_банка_кредитора
	{
		public Boolean Предъявленный_ИНН_является_реквизитом_банка;

		public Реквизиты_для_погашения_требований_кредитора Реквизиты_банка_кредитора;
	}

	public class Ответ_сервиса
	{
		public Кредитная_организация[] results;
	}

	public class Client : RestClient, IClient
	{
		protected override String ServiceName() { return "Справочник банков и филиалов"; }

		public Client(String base_url=null):base(base_url) { }

		public Кредитная_организация[] Найти_банки_по_строке_поиска(String query_text, int limit = 0)
		{
			// A null query is sent as an empty string.
			query_text = query_text ?? "";
			// A limit of 0 or above 100 becomes 100, and any other value passes through: 250 gives
			// 100, and 30 gives 30.
			limit = limit == 0 || limit > 100 ? 100 : limit;
			String url = String.Format("{0}/api-gartaro.php?action=select.banks&query={1}&options[limit]={2}", base_url, WebUtility.UrlEncode(query_text), limit);
			return HttpGet_DeserializeOkResponse<Ответ_сервиса>(url).results;
		}

		public Кредитная_организация[] Получить_список_крупных_банков_РФ()
		{
			String url = String.Format("{0}/api-gartaro.php?action=select.default.banks", base_url);
			return HttpGet_DeserializeOkResponse<Ответ_сервиса>(url).results;
		}

		public Кредитная_организация[] Найти_филиалы_банка_по_строке_поиска(String query_text, String inn, int limit = 0)
		{
			query_text = query_text ?? "";
			inn = inn ?? "";
			limit = limit == 0 || limit > 100 ? 100 : limit;
			String url = String.Format("{0}/api-gartaro.php?action=select.filials&query={1}&options[inn]={2}&options[limit]={3}", base_url, WebUtility.UrlEncode(query_text), WebUtility.UrlEncode(inn), limit);
			return HttpGet_DeserializeOkResponse<Ответ_сервиса>(url).results;
		}

		public Dictionary<string, Кредитная_организация_с_филиалом> Найти_банки_по_наименованиям(string[] наименования_банков)
		{
			String url = String.Format("{0}/api-gartaro.php?action=find.banks.by.names", base_url);
			// Posts the names as a JSON array and reads the reply as a dictionary of found banks
			// keyed by string.
			return HttpPost_json_DeserializeOkResponse<Dictionary<string, Кредитная_организация_с_филиалом>>(url, наименования_банков);
		}

		public Boolean Сохранить_реквизиты_банка_кредитора(String inn, String region_okato, String contract_number, String account_number, String filial_name, String debtor_inn=null, String use_test_time = null)
		{
			String url = base_url + "/api-gartaro.php?action=save.bank.requisites";

			// Each body field is URL-encoded, with null sent as empty. debtor-inn joins the body
			// only when it is given, while use-test-time is appended to the URL instead.
			String[] substrings = {
				"inn="+(WebUtility.UrlEncode(inn??"")),
				"region-okato="+(WebUtility.UrlEncode(region_okato??"")),
				"contract-number="+(WebUtility.UrlEncode(contract_number??"")),
				"account-number="+(WebUtility.UrlEncode(account_number??"")),
				"filial-name="+(WebUtility.UrlEncode(filial_name??""))
			};

			String query_string = String.Join("&", substrings);

			if (!string.IsNullOrEmpty(debtor_inn))
			{
				query_string += "&debtor-inn=" + WebUtility.UrlEncode(debtor_inn);
			}

			if (!string.IsNullOrEmpty(use_test_time))
			{
				url += "&use-test-time=" + WebUtility.UrlEncode(use_test_time);
			}

			// The helper throws when the status is not OK or the reply's ok is false, so any
			// returned value is true and failures arrive as exceptions.
			return HttpPost_text_SimpleBaseProcessResponse(url, query_string).ok;
		}

		public Результат_запроса_реквизитов_банка_кредитора Получить_реквизиты_банка_кредитора(String inn, String region_okato, String contract_number, String debtor_inn=null)
		{
			// The first element is the base URL with its action, so joining with & yields the full
			// query string:
			// .../api-gartaro.php?action=select.bank.requisites&inn=...&region-okato=...&contract-number=...
			String[] substrings = {
				base_url+"/api-gartaro.php?action=select.bank.requisites",
				"inn="+(WebUtility.UrlEncode(inn??"")),
				"region-okato="+(WebUtility.UrlEncode(region_okato??"")),
				"contract-number="+(WebUtility.UrlEncode(contract_number??"")),
			};
			String url = String.Join("&", substrings);

			return HttpGet_DeserializeOkResponse<Результат_запроса_реквизитов_банка_кредитора>(url);
		}
	}
}
