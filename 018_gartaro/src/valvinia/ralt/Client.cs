/*
 * Client for the trial registration service, which builds query URLs on base_url. A registration
 * request posts the manager, the version, the UTM tag and the encrypted workplace description.
 * Each later call names the trial by id_Trial to resend the confirmation code, report it, save an
 * e-mail or finish registration. The optional threshold and test time fields add extra query
 * parameters, but only when they are set.
 */
using System;
using System.Web;

using System.Runtime.Serialization.Formatters.Binary;


using System.Security.Cryptography;


using gartaro.valvinia.amap;


namespace gartaro.valvinia.ralt
{
	public class Client: RestClient, IClient
	{
		public System.Nullable<double> пороговая_степень_совпадения;
		public System.Nullable<DateTime> текущее_время;
		protected override string ServiceName() { return "Сервис регистрации пробной версии LORDATEC"; }

		/// <summary>
		/// Key and IV handed to Encrypt together with the workplace description before it is sent,
		/// so every registration request uses this pair.
		/// </summary>
		public string encrypt_Key = "ENCRYPT_KEY_PLACEHOLDER_32_CHARS";
		public string encrypt_IV = "ENCRYPT_IV_16CHR";
		public Client(string base_url = null): base(base_url) { }
		public На_запрос_регистрации Запросить_регистрацию_пробной_версии_LORDATEC_для(string version, АУ ау, string utm = null)
		{
			// Rejects a null or empty version before any workplace data is collected or the
			// service is contacted.
			if (string.IsNullOrEmpty(version)) { throw new Exception("Версия LORDATEC не может быть пустой!"); }
			var info = new Информация_о_рабочем_месте_LORDATEC_и_АУ();
			info.АУ = ау;
			info.UTM = utm;
			info.version = version;
			var workplace = new Информация_о_рабочем_месте_LORDATEC();
			workplace.По_тихому_выяснить_все_параметры_что_можно();
			info.workplace = workplace.Encrypt(encrypt_Key, encrypt_IV);
			// base_url is joined with no separator, so it must end where the script name can
			// follow directly.
			var url = string.Format("{0}gartaro-api.php?action=contract.start", base_url);
			// A null threshold leaves the parameter out entirely rather than sending an empty
			// value.
			if (пороговая_степень_совпадения.HasValue) { url += string.Format("&threshold={0}", пороговая_степень_совпадения.Value); }
			return HttpPost_obj_BaseProcessResponse<На_запрос_регистрации>(url, info);
		}
		public BaseResponse Выслать_код_подтверждения_повторно(string id_Trial, АУ ау)
		{
			var url = string.Format("{0}gartaro-api.php?action=contract.resend-code&id_Trial={1}", base_url, id_Trial);
			return HttpPost_json_SimpleBaseProcessResponse(url, ау);
		}
		public BaseResponse Сообщить_полученный_код_подтверждения(string id_Trial, string код_подтверждения)
		{
			var url = string.Format("{0}gartaro-api.php?action=contract.reg&id_Trial={1}&confirm_code={2}", base_url, id_Trial, код_подтверждения);
			return HttpGet_BaseProcessResponse<BaseResponse>(url);
		}
		public BaseResponse Сохранить_указанную_электронную_почту(string id_Trial, string email)
		{
			var url = string.Format("{0}gartaro-api.php?action=contract.reg.email&id_Trial={1}&email={2}", base_url, id_Trial, HttpUtility.UrlEncode(email));
			return HttpGet_BaseProcessResponse<BaseResponse>(url);
		}
		public На_код_подтверждения Завершить_регистрацию(string id_Trial)
		{
			var url = string.Format("{0}gartaro-api.php?action=contract.reg.confirm&id_Trial={1}", base_url, id_Trial);
			// The time is written as year-month-day, a literal T, then 24-hour time, with no time
			// zone.
			if (текущее_время.HasValue) { url += string.Format("&use-test-time={0}", текущее_время.Value.ToString("yyyy-MM-ddTHH:mm:ss")); }
			return HttpGet_BaseProcessResponse<На_код_подтверждения>(url);
		}
	}

	public class Информация_о_рабочем_месте_LORDATEC_и_АУ
	{
		public АУ АУ;
		public string UTM;
		public string version;
		public string workplace;
		public bool test_mode;
	}

}
