/*
 * Reports one usage event to the statistics service with a single GET. UsingProcedure builds the
 * query from base_url and adds each optional parameter only when it is non-empty. It attaches
 * access_token as a request header when one is set, and CheckStatusOK throws when the reply is not
 * 200; the reply body is otherwise ignored.
 */
using gartaro.valvinia;
using log4net;
using Newtonsoft.Json;
using System.Linq;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace valvinia.rams
{
    public class Client : gartaro.valvinia.Client, valvinia.rams.IClient
    {
        public string access_token;

        protected override string ServiceName() { return "Счётчики использования LORDATEC"; }

        public Client(string base_url = null) : base(base_url)
        {
          
        }

        public void UsingProcedure(string inn, string ogrn, string snils, string ContractNumber, string license_token, string section)
        {
            var sb = new StringBuilder();
            // base_url is joined without a separator, so it must end with one; with only inn
            // given, the URL ends with the license value followed by &inn= and the INN.
            sb.Append(base_url).Append("gartaro-api.php?action=using.procedure&license=").Append(license_token);
            if (!string.IsNullOrEmpty(ContractNumber))
            {
                sb.Append("&contract=").Append(ContractNumber);
            }
            if (!string.IsNullOrEmpty(snils))
            {
                sb.Append("&snils=").Append(snils);
            }
            if (!string.IsNullOrEmpty(ogrn))
            {
                sb.Append("&ogrn=").Append(ogrn);
            }
            if (!string.IsNullOrEmpty(inn))
            {
                sb.Append("&inn=").Append(inn);
            }
            if (!string.IsNullOrEmpty(section))
            {
                sb.Append("&section=").Append(section);
            }

            var final_url = sb.ToString();

            UseAccessTokenAsRequestHeader();

            var response_body = HttpGet(final_url, out var status);
            CheckStatusOK(final_url, status, response_body);
        }

        private void UseAccessTokenAsRequestHeader()
        {
            if (!string.IsNullOrEmpty(access_token))
            {
                // PrepareHeaders is one-shot, so it is set just before HttpGet creates the request
                // that consumes it.
                PrepareHeaders = (WebHeaderCollection headers) =>
                {
                    headers.Add("gartaro-datamart-access-token", access_token);
                };
            }
        }

        private static readonly ILog log = LogManager.GetLogger(typeof(valvinia.rams.Client));
    }
}
