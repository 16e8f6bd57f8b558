/*
 * Fetches the LORDATEC profile from the REST service. It then turns the API shape, which carries
 * options as a list, into a profile with an AppSettings dictionary.
 */
using System;
using System.Collections.Generic;
using System.Web;

using System.Runtime.Serialization.Formatters.Binary;


using System.Security.Cryptography;


namespace gartaro.valvinia.amap
{
	public class Client: RestClient, IClient
	{
		protected override string ServiceName() { return "Профиль LORDATEC"; }
		public Client(string base_url = null): base(base_url) { }
		public Профиль_LORDATEC Загрузить_свежий_профиль(int RevisionGreaterThan = 0, string ContractNumber = null)
		{
			var url = $"{base_url}?action=gartaro.profile&revision-greater-than={RevisionGreaterThan}";
			// The contract filter is added only for a non-empty number, and it is escaped so its
			// characters cannot break the query string.
			if (!string.IsNullOrEmpty(ContractNumber)) { url += "&contract=" + Uri.EscapeDataString(ContractNumber); }
			var profile_from_api = HttpGet_DeserializeOkResponse<Профиль_LORDATEC_из_api>(url);
			if (profile_from_api == null) { return null; }
			var result = new Профиль_LORDATEC { Revision = profile_from_api.Revision, ЕФРСБ = profile_from_api.ЕФРСБ };
			result.AppSettings = new Dictionary<string, string>();
			// If two options share a name, the first one wins: A=1 then A=2 gives AppSettings["A"]
			// = "1". A null option list leaves AppSettings empty but not null.
			if (profile_from_api.Опции != null) { foreach (var option in profile_from_api.Опции) { if (!result.AppSettings.ContainsKey(option.name)) { result.AppSettings.Add(option.name, option.ovalue); } } }
			return result;
		}
	}
}
