/*
 * Searches passport-issuing subdivisions by free text and sends a license token with every query.
 */
using System;
using System.Collections.Generic;

namespace gartaro.valvinia.rvps
{



    public class Подразделение_МВД_выдающее_паспорт
    {
        public string id_Subdivision;

        public string Наименование;
        public string Код_подразделения;
    }

    /// <summary>
    /// Derives from the base Client directly rather than RestClient, so none of the ok-checking
    /// helpers in RestClient are available here.
    /// </summary>
    public class Client : gartaro.valvinia.Client, IClient
    {
        public String license_token;

        protected override String ServiceName() { return "Поиск подразделений МВД выдающих паспорта"; }

        public Client(String base_url = null) : base(base_url) { }

        public List<Подразделение_МВД_выдающее_паспорт> Запросить_список_подходящих_подразделений_по_строке(String query)
        {
            // license_token must be set before calling. A null or empty token throws before any
            // request is made.
            if (String.IsNullOrEmpty(license_token)) throw new Exception("пустой license_token!");

            // The query and the token are both URL-encoded, so spaces and symbols in the search
            // text cannot break the query string.
            String url = String.Format("{0}?action=search.subdivision&query={1}&license_token={2}", base_url, System.Web.HttpUtility.UrlEncode(query), System.Web.HttpUtility.UrlEncode(license_token));
            return HttpGet_DeserializeOkResponse<List<Подразделение_МВД_выдающее_паспорт>>(url);
        }
    }
}
