/*
 * Extends a base valvinia client to call the usage-counter endpoint. UsingProcedure builds a GET
 * URL from base_url with the license token, then appends contract, SNILS, OGRN, INN and section in
 * that order when each is non-empty. It sends the request through the base HttpGet and passes the
 * status to CheckStatusOK. The access-token header is hooked in only when access_token is set.
 */
using System;
using System.Text;
using System.Security.Cryptography.X509Certificates;
using System.Net;
using System.Web.Script.Serialization;
using log4net;

namespace valvinia.rams
{
	public class Client : gartaro.valvinia.Client, IClient
	{
		public String access_token = null;

		/* Переопределим наименование сервиса */
		protected override String ServiceName()
		{
			return "Счётчики использования LORDATEC";
		}

		public Client(String base_url=null) : base(base_url)
		{
		}

        private static readonly ILog _log = LogManager.GetLogger(typeof(Client));

		private void PrepareHeadersDefault(WebHeaderCollection hdr)
		{
			hdr.Add("ama-datamart-access-token", access_token);
		}

		public void UsingProcedure(String inn, String ogrn, String snils, String ContractNumber, String license_token, String section)
		{
			 // action=using.procedure&license=...&contract=...&...
			StringBuilder resource = new StringBuilder();
			// With only inn "123" and section "2" given, the URL ends in
			// "license=T&inn=123&section=2", where T is the license token. Each value is appended
			// as is.
			resource.Append(base_url).Append("ama-api.php?"+
				"action=using.procedure&" +
				"license=").Append(license_token);

			if( !String.IsNullOrEmpty(ContractNumber) )
			{
				resource.Append( "&contract=").Append(ContractNumber);
			}
			
			if( !String.IsNullOrEmpty(snils) )
			{
				resource.Append("&snils=").Append(snils);
			}
			
			if( !String.IsNullOrEmpty(ogrn) )
			{
				resource.Append("&ogrn=").Append(ogrn);
			}

			if( !String.IsNullOrEmpty(inn) )
			{
				resource.Append("&inn=").Append(inn);
			}

			if ( !String.IsNullOrEmpty(section) ) 
			{ 
				resource.Append("&section=").Append(section);
			}

			String url = resource.ToString();

			/* если указан access_token,
			 * то установим заголовок авторизации
			 */
			PrepareHeadersRAMS();

			HttpStatusCode STATUS = default(HttpStatusCode);
			String res = HttpGet(url, out STATUS);

			CheckStatusOK(url, STATUS, res);
		}

        /// <summary>
        /// The hook is only ever assigned, never reset. After one send with a token, later sends
        /// still go through PrepareHeadersDefault using the current access_token.
        /// </summary>
        private void PrepareHeadersRAMS()
        {
            if (!String.IsNullOrEmpty(this.access_token))
            {
                this.PrepareHeaders = this.PrepareHeadersDefault;
            }
        }
    }

}
